/*
 * Puts captions beside a LegalNamePickerSimple: three labels stacked at heights 4, 28 and 52 on
 * the left, and the inner picker at X 100, stretched by its Top|Left|Right anchor. Loading,
 * saving, ReadOnly and isToVisible are all passed straight to the inner picker.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects;

namespace GALRIRIX.Economic.Subjects.UI
{
	public class LegalNamePicker : System.Windows.Forms.UserControl, ILegalNameControls
	{
		//--- Поля преставления имени юр лица --------------
		private System.Windows.Forms.Label lblNameLegal;
		private System.Windows.Forms.Label lblShortNameLegal;
		private System.Windows.Forms.Label lblNameTo;
		/// <summary>
		/// This field is public, so callers can reach the inner picker directly. isToVisible
		/// changes only the inner addressee box; lblNameTo keeps the visibility set in
		/// InitializeComponent.
		/// </summary>
		public GALRIRIX.Economic.Subjects.UI.LegalNamePickerSimple legalNamePickerSimple;

		private System.ComponentModel.Container components = null;

		//--------------------------------
		public LegalNamePicker()
		{
			//---------------------
			InitializeComponent();
		}
		//--- Включает и отключает доступность контролов на запись -----
		public bool ReadOnly { set { legalNamePickerSimple.ReadOnly = value; } }
		//--- Признак видимости поля NameTo ---------------------
		public bool isToVisible { get { return legalNamePickerSimple.isToVisible; } set { legalNamePickerSimple.isToVisible = value; } }
		//--------------------------------------------
		public void DataLoad(ILegalPerson lp)
		{
			legalNamePickerSimple.DataLoad(lp);
		}
		//--------------------------------------------
		public void DataLoad(ISubject em)
		{
			// Uses the same mapping as LegalNameControls.DataLoad(ISubject), reached through the
			// inner picker.
			legalNamePickerSimple.DataLoad(em);
		}
		//--------------------------
		public void DataSave(ILegalPerson lp)
		{
			legalNamePickerSimple.DataSave(lp);
		}
		//---- Освобождение ресурсов ---------------------
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}

			base.Dispose(disposing);
		}
		//---- Initialize some controls --------------------------
		private void InitializeComponent()
		{
			this.lblNameLegal = new System.Windows.Forms.Label();
			this.lblShortNameLegal = new System.Windows.Forms.Label();
			this.lblNameTo = new System.Windows.Forms.Label();
			this.legalNamePickerSimple = new GALRIRIX.Economic.Subjects.UI.LegalNamePickerSimple();
			this.SuspendLayout();
			// 
			// lblNameLegal
			// 
			this.lblNameLegal.AutoSize = true;
			this.lblNameLegal.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lblNameLegal.Location = new System.Drawing.Point(4, 4);
			this.lblNameLegal.Name = "lblName";
			this.lblNameLegal.Size = new System.Drawing.Size(59, 16);
			this.lblNameLegal.TabIndex = 29;
			this.lblNameLegal.Text = "Название:";
			this.lblNameLegal.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblShortNameLegal
			// 
			this.lblShortNameLegal.AutoSize = true;
			this.lblShortNameLegal.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lblShortNameLegal.Location = new System.Drawing.Point(4, 28);
			this.lblShortNameLegal.Name = "lblShortName";
			this.lblShortNameLegal.Size = new System.Drawing.Size(89, 16);
			this.lblShortNameLegal.TabIndex = 30;
			this.lblShortNameLegal.Text = "Сокр. название:";
			this.lblShortNameLegal.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblNameTo
			// 
			this.lblNameTo.AutoSize = true;
			this.lblNameTo.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lblNameTo.Location = new System.Drawing.Point(4, 52);
			this.lblNameTo.Name = "lblNameTo";
			this.lblNameTo.Size = new System.Drawing.Size(35, 16);
			this.lblNameTo.TabIndex = 32;
			this.lblNameTo.Text = "Кому:";
			this.lblNameTo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// legalNamePickerSimple
			// 
			this.legalNamePickerSimple.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right);
			this.legalNamePickerSimple.AutoScroll = true;
			this.legalNamePickerSimple.AutoScrollMinSize = new System.Drawing.Size(36, 68);
			this.legalNamePickerSimple.isToVisible = true;
			this.legalNamePickerSimple.Location = new System.Drawing.Point(100, 0);
			this.legalNamePickerSimple.Name = "legalNamePickerSimple";
			this.legalNamePickerSimple.Size = new System.Drawing.Size(36, 72);
			this.legalNamePickerSimple.TabIndex = 33;
			// 
			// LegalNamePicker
			// 
			this.AutoScroll = true;
			this.Controls.Add(this.legalNamePickerSimple);
			this.Controls.Add(this.lblNameTo);
			this.Controls.Add(this.lblNameLegal);
			this.Controls.Add(this.lblShortNameLegal);
			this.Name = "LegalNamePicker";
			this.Size = new System.Drawing.Size(136, 72);
			this.ResumeLayout(false);
		}
	}
}
