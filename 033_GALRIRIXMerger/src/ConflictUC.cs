/*
 * Lets the user choose, for one conflicting imported object, whether to merge it into the stored
 * object, add it as new, or ignore it, and shows its field values in a FieldTable. SetData wraps
 * the given values in ObjectValuesWithFilteredFields and passes them to the table with m_Settings
 * and the current Decision, then rebuilds the grid. Each radio-button change sends the same data
 * again with the new Decision. Choosing Ignore swaps the table and its caption for a
 * DoNotImportMessageUC placed over the table's area. SetData must run before DefaultMerge or any
 * radio change, because both read the table's stored fields.
 */
using System;
using Xceed.Grid;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;

namespace GALRIRIX.Merger 
{
	public class ConflictUC : System.Windows.Forms.UserControl
	{
		protected System.ComponentModel.IContainer components;
		protected RadioButton rbMerge;
		protected RadioButton rbAddNew;
		protected RadioButton rbIgnore;
		protected GroupBox gboxDecision;
		protected FieldTable ucFieldTable;
		private Label lProperties;
		protected DoNotImportMessageUC ucNotImportMessage;
		protected IObjectValues m_Fields;
		/// <summary>
		/// The table receives this object in SetData and UpdateTable_Handler. EditParameters fills
		/// it from the dialog before rebuilding the grid.
		/// </summary>
		public ViewFieldsSettings m_Settings = new ViewFieldsSettings();

		public ConflictUC()
		{
			InitializeComponent();
			// Created outside the designer code. It copies the table's location, size and anchor
			// so that, when shown for Ignore, it covers exactly the table's area and resizes with
			// it.
			ucNotImportMessage = new DoNotImportMessageUC();
			this.Controls.Add(ucNotImportMessage);
			ucNotImportMessage.Location = ucFieldTable.Location;
			ucNotImportMessage.Size = ucFieldTable.Size;
			ucNotImportMessage.Anchor = ucFieldTable.Anchor;
		}

		public void SetData(IObjectValues mt)
		{
			m_Fields = mt;
			// The filtering wrapper is created only here. Radio changes reuse
			// ucFieldTable.m_Fields, so any filter flags UpdateGrid copied into it remain in
			// place.
			ucFieldTable.SetData(new ObjectValuesWithFilteredFields(m_Fields),m_Settings,Decision);
			ucFieldTable.UpdateGrid();
		}

		/// <summary>
		/// Default method of merging for underlying FieldValues.
		/// Then updates the grid of ucFieldTable.
		/// </summary>
		public virtual void DefaultMerge()
		{
			ucFieldTable.m_Fields.DefaultMerge();
			ucFieldTable.UpdateGrid();
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		protected void InitializeComponent()
		{
			this.ucFieldTable = new GALRIRIX.Merger.FieldTable();
			this.gboxDecision = new System.Windows.Forms.GroupBox();
			this.rbMerge = new System.Windows.Forms.RadioButton();
			this.rbAddNew = new System.Windows.Forms.RadioButton();
			this.rbIgnore = new System.Windows.Forms.RadioButton();
			this.lProperties = new System.Windows.Forms.Label();
			this.gboxDecision.SuspendLayout();
			this.SuspendLayout();
			// 
			// ucFieldTable
			// 
			this.ucFieldTable.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right);
			this.ucFieldTable.AutoScroll = true;
			this.ucFieldTable.AutoScrollMinSize = new System.Drawing.Size(272, 160);
			this.ucFieldTable.Location = new System.Drawing.Point(8, 32);
			this.ucFieldTable.Name = "ucFieldTable";
			this.ucFieldTable.Size = new System.Drawing.Size(376, 160);
			this.ucFieldTable.TabIndex = 0;
			// 
			// gboxDecision
			// 
			this.gboxDecision.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right);
			this.gboxDecision.Controls.Add(this.rbMerge);
			this.gboxDecision.Controls.Add(this.rbAddNew);
			this.gboxDecision.Controls.Add(this.rbIgnore);
			this.gboxDecision.Location = new System.Drawing.Point(8, 192);
			this.gboxDecision.Name = "gboxDecision";
			this.gboxDecision.Size = new System.Drawing.Size(376, 88);
			this.gboxDecision.TabIndex = 17;
			this.gboxDecision.TabStop = false;
			this.gboxDecision.Text = "Действие";
			// 
			// rbMerge
			// 
			this.rbMerge.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.rbMerge.Checked = true;
			this.rbMerge.Location = new System.Drawing.Point(24, 16);
			this.rbMerge.Name = "rbMerge";
			this.rbMerge.Size = new System.Drawing.Size(344, 24);
			this.rbMerge.TabIndex = 11;
			this.rbMerge.TabStop = true;
			this.rbMerge.Text = "Объединить — изменить объект из базы, не добавляя новый";
			this.rbMerge.CheckedChanged += new System.EventHandler(this.UpdateTable_Handler);
			// 
			// rbAddNew
			// 
			this.rbAddNew.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.rbAddNew.Location = new System.Drawing.Point(24, 37);
			this.rbAddNew.Name = "rbAddNew";
			this.rbAddNew.Size = new System.Drawing.Size(344, 24);
			this.rbAddNew.TabIndex = 12;
			this.rbAddNew.Text = "Добавить новый — добавить импортируемый объект в базу";
			this.rbAddNew.CheckedChanged += new System.EventHandler(this.UpdateTable_Handler);
			// 
			// rbIgnore
			// 
			this.rbIgnore.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.rbIgnore.Location = new System.Drawing.Point(24, 58);
			this.rbIgnore.Name = "rbIgnore";
			this.rbIgnore.Size = new System.Drawing.Size(344, 24);
			this.rbIgnore.TabIndex = 13;
			this.rbIgnore.Text = "Проигнорировать — не импортировать объект";
			this.rbIgnore.CheckedChanged += new System.EventHandler(this.UpdateTable_Handler);
			// 
			// lProperties
			// 
			this.lProperties.Location = new System.Drawing.Point(8, 8);
			this.lProperties.Name = "lProperties";
			this.lProperties.Size = new System.Drawing.Size(376, 23);
			this.lProperties.TabIndex = 18;
			this.lProperties.Text = "Свойства конфликтующих объектов:";
			// 
			// ConflictFields
			// 
			this.AutoScroll = true;
			this.AutoScrollMinSize = new System.Drawing.Size(392, 288);
			this.Controls.Add(this.lProperties);
			this.Controls.Add(this.ucFieldTable);
			this.Controls.Add(this.gboxDecision);
			this.Name = "ConflictFields";
			this.Size = new System.Drawing.Size(392, 288);
			this.gboxDecision.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// The getter checks Add first, then Merge, and returns Ignore when neither is checked. The
		/// setter checks one button, which raises CheckedChanged and rebuilds the table if that
		/// button was not already checked; values outside the three cases change nothing.
		/// </summary>
		public virtual ConflictDecision Decision
		{
			get 
			{
				if (rbAddNew.Checked == true)
					return ConflictDecision.Add;
				if (rbMerge.Checked == true)
					return ConflictDecision.Merge;
				return ConflictDecision.Ignore;
			}
			set
			{
				switch(value)
				{
					case ConflictDecision.Add:
						rbAddNew.Checked = true;
						break;
					case ConflictDecision.Merge:
						rbMerge.Checked = true;
						break;
					case ConflictDecision.Ignore:
						rbIgnore.Checked = true;
						break;
				}
			}
		}

		/// <summary>
		/// Handler for checking radio buttons.
		/// Updates the grid and shows either the field table or the "do not import" message.
		/// </summary>
		protected virtual void UpdateTable_Handler(object sender, System.EventArgs e)
		{
			// Runs for the button losing the check as well as the one gaining it, so a single
			// click rebuilds the grid once per event.
			ucFieldTable.SetData(ucFieldTable.m_Fields, m_Settings, Decision);
			ucFieldTable.UpdateGrid();
			// Ignore hides the table and its caption and shows the message; Merge and Add do the
			// reverse.
			ucFieldTable.Visible = Decision != ConflictDecision.Ignore;
			ucNotImportMessage.Visible = Decision == ConflictDecision.Ignore;
			lProperties.Visible = Decision != ConflictDecision.Ignore;
		}

		public virtual void EditParameters()
		{
			ViewFieldsSettingsForm frm = new ViewFieldsSettingsForm();
			// Copies the current settings into the dialog. The values are copied back and the grid
			// rebuilt only on OK, so Cancel leaves m_Settings as it was.
			ViewFieldsSettings.Load(frm,m_Settings);
			if (frm.ShowDialog(this) == DialogResult.OK)
			{
				ViewFieldsSettings.Load(m_Settings,frm);
				ucFieldTable.UpdateGrid();
			}
		}
		

	}
}
