/*
 * Shows a read-only summary of the filter selected in the parent FilterListControl: a type label,
 * the display name and the description text the filter builds. Selection events fill it through
 * DataLoad. An edit request hides it, and reloading the filter list shows it again, the opposite
 * of what FilterConditionsControl does on those same events.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using System.Windows.Forms.Design;

using GALRIRIX.Filters.Interface;

namespace GALRIRIX.Filters.Controls
{
	/// <summary>
	/// Summary description for FilterDescriptionControl.
	/// </summary>
	public class FilterDescriptionControl : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.TextBox textBoxQueryScheme;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		private NamedCustomDBFilter m_Filter;
		private System.Windows.Forms.Label labelFilterType;
		private System.Windows.Forms.TextBox textFilterName;
		private System.Windows.Forms.Label labelFilterDescriptionHead;
		private FilterListControl m_FilterControl;

		public FilterDescriptionControl()
		{
			InitializeComponent();
			// Both text boxes are read-only, so the summary cannot be edited even when enabled.
			textFilterName.ReadOnly = true;
			textBoxQueryScheme.ReadOnly = true;
			
			textBoxQueryScheme.Text = String.Empty;
		}

		internal FilterListControl theFilterListControl
		{
			set
			{
				m_FilterControl = value;
				// Selecting a filter refreshes the summary, starting an edit hides it, and
				// reloading the list brings it back.
				m_FilterControl.FilterListSelectEvent += new FilterListControl.FilterListSelectEventHandler(DataLoad);
				m_FilterControl.FilterListEditEvent += new FilterListControl.FilterListEditEventHandler(CloseControl);
				m_FilterControl.LoadFiltersEvent += new EventHandler(	OnLoadFilters);
			}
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

		public void DataLoad(object sender, FilterListSelectEventArgs ea) 
		{
			m_Filter = ea.Filter;
			// A null filter is allowed and gives an empty name and an empty description.
			textFilterName.Text = m_Filter != null ? m_Filter.ToString() : String.Empty;
			// System filters get a '*' prefix and a suffix. Example: "Orders" becomes "*Orders
			// (системный фильтр)", and a null filter becomes "* (системный фильтр)".
			if(ea.IsStandart) 
			{
				labelFilterType.Text = "Системный фильтр";
				textFilterName.Text = "*" + textFilterName.Text;
				textFilterName.Text += " (системный фильтр)";
			}
			else 
			{
				labelFilterType.Text = "Пользовательский фильтр";
			}

			// The description is built only when a filter is present; otherwise the box is
			// cleared.
			StringBuilder sb = new StringBuilder();
			if(m_Filter != null)
				m_Filter.PrepareDescription(sb);
			textBoxQueryScheme.Text = m_Filter != null ? sb.ToString() : String.Empty;
			Enabled = true;
		}

		public void CloseControl(object sender, FilterListEditEventArgs ea) 
		{
			this.Visible = false;
		}

		/// <summary>
		/// Fits the type label to its text plus 20 pixels and stretches the name box from 5 pixels
		/// past the label's width to x = 495. Example: a 150-pixel measurement gives a label 170
		/// wide and a name box at x 175 that is 320 wide.
		/// </summary>
		private void NormalizeAllControlsWidth()
		{
			Graphics g = this.CreateGraphics();
			SizeF size = g.MeasureString(labelFilterType.Text, labelFilterType.Font);
			// The Graphics object from CreateGraphics is disposed right after measuring.
			g.Dispose();
			labelFilterType.Width = (int)size.Width + 20;
			textFilterName.Location = new Point(5 + labelFilterType.Width, textFilterName.Location.Y);
			textFilterName.Width = 495 - textFilterName.Location.X;
		}

		#region Зарезервированные обработчики событий


		public void OnLoadFilters(object sender, EventArgs ea) 
		{
			// Shows the summary again after the list reloads, undoing the hide done by
			// CloseControl.
			this.Visible = true;
		}

		#endregion

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.textBoxQueryScheme = new System.Windows.Forms.TextBox();
			this.labelFilterType = new System.Windows.Forms.Label();
			this.textFilterName = new System.Windows.Forms.TextBox();
			this.labelFilterDescriptionHead = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// textBoxQueryScheme
			// 
			this.textBoxQueryScheme.BackColor = System.Drawing.SystemColors.Control;
			this.textBoxQueryScheme.Enabled = false;
			this.textBoxQueryScheme.Location = new System.Drawing.Point(10, 80);
			this.textBoxQueryScheme.Multiline = true;
			this.textBoxQueryScheme.Name = "textBoxFilterDescription";
			this.textBoxQueryScheme.Size = new System.Drawing.Size(280, 304);
			this.textBoxQueryScheme.TabIndex = 8;
			this.textBoxQueryScheme.Text = "";
			// 
			// labelFilterType
			// 
			this.labelFilterType.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.labelFilterType.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.labelFilterType.Location = new System.Drawing.Point(10, 10);
			this.labelFilterType.Name = "labelFilterType";
			this.labelFilterType.Size = new System.Drawing.Size(203, 23);
			this.labelFilterType.TabIndex = 9;
			// 
			// textFilterName
			// 
			this.textFilterName.BackColor = System.Drawing.SystemColors.Control;
			this.textFilterName.Enabled = false;
			this.textFilterName.Location = new System.Drawing.Point(10, 33);
			this.textFilterName.Name = "textFilterName";
			this.textFilterName.Size = new System.Drawing.Size(280, 21);
			this.textFilterName.TabIndex = 10;
			this.textFilterName.Text = "";
			// 
			// labelFilterDescriptionHead
			// 
			this.labelFilterDescriptionHead.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.labelFilterDescriptionHead.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.labelFilterDescriptionHead.Location = new System.Drawing.Point(10, 63);
			this.labelFilterDescriptionHead.Name = "labelFilterDescriptionHead";
			this.labelFilterDescriptionHead.Size = new System.Drawing.Size(104, 24);
			this.labelFilterDescriptionHead.TabIndex = 11;
			this.labelFilterDescriptionHead.Text = "Условия фильтра:";
			// 
			// FilterDescriptionControl
			// 
			this.Controls.Add(this.textFilterName);
			this.Controls.Add(this.labelFilterType);
			this.Controls.Add(this.textBoxQueryScheme);
			this.Controls.Add(this.labelFilterDescriptionHead);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.Name = "FilterDescriptionControl";
			this.Size = new System.Drawing.Size(300, 400);
			this.ResumeLayout(false);

		}
	}
}
