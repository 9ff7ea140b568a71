/*
 * Asks for the values of a filter's conditions that are left to be given when the filter is
 * invoked. DataLoad collects every node tag from the filter's specificators and stacks one
 * FilterConditionControl per unfilled condition. It then sizes the form to fit and keeps a map
 * from each control to its condition's index. Apply validates every control and writes each
 * control's item back into FieldFilters at its mapped index; a failure keeps the form open.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using GALRIRIX.Filters.Interface;
using GALRIRIX.Filters.Controls;
using GALRIRIX.Common;

namespace GALRIRIX.Filters.Dialogs
{
	/// <summary>
	/// Summary description for FilterTemplateDialog.
	/// </summary>
	public class FilterTemplateDialog : Form, IFilterSpecificatorList
	{
		private System.Windows.Forms.Button buttonApplyFilter;
		private System.Windows.Forms.Button buttonCancel;
		/// <summary>
		/// Required designer variable.
		/// </summary>

		private System.ComponentModel.Container components = null;

		private FilterTemplateDialogArguments m_FilterArgs;
		
		private NamedCustomDBFilter CurrentFilter
		{
			get
			{
				return m_FilterArgs.Filter;
			}
		}
		private System.Collections.ArrayList m_FilterEditors = new ArrayList();
		private System.Collections.ArrayList m_AttachedNodeTags = new ArrayList();
		/// <summary>
		/// Position k holds the FieldFilters index of the k-th control. ModifyFilter finds k
		/// through the control's TabIndex, which DataLoad numbers from 0 in the same order. For
		/// example, conditions [filled, unfilled, unfilled] give the map [1, 2].
		/// </summary>
		private System.Collections.ArrayList filter_to_editors_map = new ArrayList();

		public FilterTemplateDialog( FilterTemplateDialogArguments args)
		{
			// 
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			buttonApplyFilter.DialogResult = DialogResult.OK;
			buttonCancel.DialogResult = DialogResult.Cancel;
			
			m_FilterArgs = args;
			DataLoad();
		}
		/// <summary>
		/// Each control's ResizeControl(508) returns its height, which moves start_top down. Two
		/// controls 60 high take start_top from 10 to 130, where the buttons go, and the form
		/// becomes 198 high. An unfilled condition with no matching tag shows a warning and returns
		/// early, before the buttons are placed and before any control is added.
		/// </summary>
		public void DataLoad()
		{
			this.Text = CurrentFilter.Name;
			int start_top = 10;
			
			CurrentFilter.FieldSpecificators.Fill( this);
			
			int tabindex1 = 0;
			int i = 0;
			foreach ( CustomFilterItem citem in CurrentFilter.FieldFilters)
			{
				if ( !citem.IsFilled)
				{
					int ni = GetAttachedItemIndex( citem);
					if ( ni != -1)
					{
						FilterConditionControl ff = new FilterConditionControl( citem, (NodeTag)m_AttachedNodeTags[ni], m_FilterArgs.Home);
						ff.Anchor = System.Windows.Forms.AnchorStyles.None;
						m_FilterEditors.Add( ff);
						ff.Location = new System.Drawing.Point( 0, start_top);
						start_top = start_top + ff.ResizeControl( 508);
						ff.TabIndex = tabindex1;
						if ( tabindex1 == 0 && ff.CanFocus)
							ff.Focus();
						tabindex1++;
						filter_to_editors_map.Add( i);
					}
					else
					{
						//Выводим сообщение об ошибке и выходим из диалога.
						Alert.Warning( ( IWin32Window) null, "Пользовательский фильтр содержит неверные значения");
						DialogResult = DialogResult.None;
						return;
					}
				}
				i++;
			}
			buttonApplyFilter.Location = new System.Drawing.Point( buttonApplyFilter.Location.X, start_top);
			buttonApplyFilter.TabStop = false;
			buttonCancel.Location = new System.Drawing.Point( buttonCancel.Location.X, start_top);
			buttonCancel.TabStop = false;
			start_top = start_top + 28;
			
			this.Size = new Size( 515, start_top + 40);
			
			foreach ( UserControl uc in this.m_FilterEditors)
				this.Controls.Add( uc);
			
			FormBorderStyle = FormBorderStyle.FixedDialog;
		}
		/// <summary>
		/// Returns the index of the first non-null tag whose id equals the item's, or -1.
		/// </summary>
		private int GetAttachedItemIndex( GALRIRIX.Filters.Interface.IFilterItem item)
		{
			int item_idx = -1;
			for (int i = 0; i < m_AttachedNodeTags.Count; i++)
			{
				NodeTag nt = m_AttachedNodeTags[i] as NodeTag;
				if ( nt != null && nt.id == item.id)
				{
					item_idx = i;
					break;
				}
			}
			return item_idx;
		}
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.buttonApplyFilter = new System.Windows.Forms.Button();
			this.buttonCancel = new System.Windows.Forms.Button();
			
			this.SuspendLayout();
			// 
			// buttonApplyFilter
			// 
			this.buttonApplyFilter.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonApplyFilter.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.buttonApplyFilter.Location = new System.Drawing.Point(10, 10);
			this.buttonApplyFilter.Name = "buttonApplyFilter";
			this.buttonApplyFilter.Size = new System.Drawing.Size(235, 23);
			this.buttonApplyFilter.TabIndex = 0;
			this.buttonApplyFilter.Text = "Применить фильтр";
			this.buttonApplyFilter.Click += new System.EventHandler( this.buttonApplyFilter_Click);
			// 
			// buttonCancel
			// 
			this.buttonCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.buttonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonCancel.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.buttonCancel.Location = new System.Drawing.Point(257, 10);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.Size = new System.Drawing.Size(235, 23);
			this.buttonCancel.TabIndex = 1;
			this.buttonCancel.Text = "Отменить";
			
			// 
			// FilterTemplateDialog
			// 
			this.AcceptButton = this.buttonApplyFilter;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 14);
			this.CancelButton = this.buttonCancel;
			this.ClientSize = new System.Drawing.Size(502, 43);
			this.Controls.Add( this.buttonCancel);
			this.Controls.Add( this.buttonApplyFilter);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FilterTemplateDialog";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.ResumeLayout( false);
		}
		#endregion

		/// <summary>
		/// A failed check resets DialogResult to None so the button's OK result does not close the
		/// form.
		/// </summary>
		private void buttonApplyFilter_Click( object sender, System.EventArgs e)
		{
			if ( ValidateControls())
			{
				ModifyFilter();
				return;
			}
			DialogResult = DialogResult.None;
		}
		/// <summary>
		/// Every tag is kept, null ones included, for DataLoad to search.
		/// </summary>
		public void AddSpecNode( string text, GALRIRIX.Filters.Interface.NodeTag node_tag)
		{
			m_AttachedNodeTags.Add( node_tag);
		}
		private void ModifyFilter()
		{
			int i = 0;
			foreach ( FilterConditionControl editor in m_FilterEditors)
			{
				this.CurrentFilter.FieldFilters[(int)filter_to_editors_map[editor.TabIndex]] = editor.GetModifiedFilterItem();
				i++;
			}
		}
		/// <summary>
		/// Stops at the first invalid control and focuses it after the warning.
		/// </summary>
		private bool ValidateControls()
		{
			foreach ( FilterConditionControl c in m_FilterEditors)
			{
				if ( !c.ValidateControl())
				{
					Alert.Warning( this, "Некоторые условия фильтра неверно заполнены");
					c.Focus();
					return false;
				}
			}
			return true;
		}
	}
}
