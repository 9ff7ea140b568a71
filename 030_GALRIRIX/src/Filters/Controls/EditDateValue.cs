/*
 * Filter value editor for a date field. A combo box picks a CompareDateVariants comparison, and
 * two date text boxes with "current" check boxes give the bounds; the second set is shown only for
 * Interval. Every edit raises FilterChanged(true). FilterItem copies the controls into and out of
 * the IDateTimeFilter kept in _field, so the getter returns that same object, updated.
 * ValidateControls checks both boxes and swaps their tab order so the box that failed first comes
 * first.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using GALRIRIX.Common;
using GALRIRIX.Filters;
using GALRIRIX.Filters.Common;
using GALRIRIX.Filters.Interface;

namespace GALRIRIX.Filters.Controls
{
	public class EditDateValue : UserControl, IFieldValueEditor, IValidateable
	{
		public event OnModify FilterChanged;

		public EditDateValue()
		{
			this.InitializeComponent();

			this.comboBoxCompareVariants .Items.Clear();

			// One item per enum value in GetValues order; SelectedIndex maps back by casting,
			// which holds only while the values run 0, 1, 2 and so on in order.
			foreach(CompareDateVariants v in Enum.GetValues(typeof(CompareDateVariants)))
			{
				this.comboBoxCompareVariants.Items.Add(GALRIRIX.Common.DataMap.CompareVariant.GetName(v));
			}
			// Keeps the combo box out of keyboard tab order.
			this.comboBoxCompareVariants.TabStop=false;

			this.comboBoxCompareVariants.SelectedItem=0;
		}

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

		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.comboBoxCompareVariants = new System.Windows.Forms.ComboBox();
			this.pkrDate1 = new GALRIRIX.Common.Controls.DatePicker();
			this.txtDate1 = new System.Windows.Forms.TextBox();
			this.pkrDate2 = new GALRIRIX.Common.Controls.DatePicker();
			this.txtDate2 = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.checkBoxDate1Current = new System.Windows.Forms.CheckBox();
			this.checkBoxDate2Current = new System.Windows.Forms.CheckBox();
			this.SuspendLayout();
			// 
			// comboBoxCompareVariants
			// 
			this.comboBoxCompareVariants.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboBoxCompareVariants.Location = new System.Drawing.Point(10, 10);
			this.comboBoxCompareVariants.Name = "comboBoxCompareVariants";
			this.comboBoxCompareVariants.Size = new System.Drawing.Size(226, 21);
			this.comboBoxCompareVariants.TabIndex = 1;
			this.comboBoxCompareVariants.SelectedIndexChanged += new System.EventHandler(this.comboBoxCompareVariants_TabIndexChanged);
			this.comboBoxCompareVariants.SelectedIndexChanged += new System.EventHandler(this.comboBoxCompareVariants_SelectedIndexChanged);
			// 
			// pkrDate1
			// 
			this.pkrDate1.Location = new System.Drawing.Point(344, 12);
			this.pkrDate1.Name = "pkrDate1";
			this.pkrDate1.Size = new System.Drawing.Size(16, 16);
			this.pkrDate1.TabIndex = 9;
			this.pkrDate1.TabStop = false;
			// 
			// txtDate1
			// 
			this.txtDate1.Location = new System.Drawing.Point(256, 10);
			this.txtDate1.MaxLength = 15;
			this.txtDate1.Name = "txtDate1";
			this.txtDate1.Size = new System.Drawing.Size(84, 21);
			this.txtDate1.TabIndex = 1;
			this.txtDate1.Text = "";
			this.txtDate1.TextChanged += new System.EventHandler(this.txtDate1_TextChanged);
			// 
			// pkrDate2
			// 
			this.pkrDate2.Location = new System.Drawing.Point(344, 38);
			this.pkrDate2.Name = "pkrDate2";
			this.pkrDate2.Size = new System.Drawing.Size(16, 16);
			this.pkrDate2.TabIndex = 11;
			this.pkrDate2.TabStop = false;
			// 
			// txtDate2
			// 
			this.txtDate2.Location = new System.Drawing.Point(256, 36);
			this.txtDate2.MaxLength = 15;
			this.txtDate2.Name = "txtDate2";
			this.txtDate2.Size = new System.Drawing.Size(84, 21);
			this.txtDate2.TabIndex = 2;
			this.txtDate2.Text = "";
			this.txtDate2.TextChanged += new System.EventHandler(this.txtDate2_TextChanged);
			// 
			// label1
			// 
			this.label1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.label1.Location = new System.Drawing.Point(244, 12);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(16, 23);
			this.label1.TabIndex = 12;
			this.label1.Text = "с";
			// 
			// label2
			// 
			this.label2.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.label2.Location = new System.Drawing.Point(236, 38);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(28, 21);
			this.label2.TabIndex = 13;
			this.label2.Text = "по";
			// 
			// checkBoxDate1Current
			// 
			this.checkBoxDate1Current.Location = new System.Drawing.Point(368, 11);
			this.checkBoxDate1Current.Name = "checkBoxDate1Current";
			this.checkBoxDate1Current.Size = new System.Drawing.Size(80, 21);
			this.checkBoxDate1Current.TabIndex = 3;
			this.checkBoxDate1Current.Text = "текущая";
			this.checkBoxDate1Current.CheckedChanged += new System.EventHandler(this.checkBoxDate1Current_CheckedChanged);
			// 
			// checkBoxDate2Current
			// 
			this.checkBoxDate2Current.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.checkBoxDate2Current.Location = new System.Drawing.Point(368, 37);
			this.checkBoxDate2Current.Name = "checkBoxDate2Current";
			this.checkBoxDate2Current.Size = new System.Drawing.Size(80, 20);
			this.checkBoxDate2Current.TabIndex = 4;
			this.checkBoxDate2Current.Text = "текущая";
			this.checkBoxDate2Current.CheckedChanged += new System.EventHandler(this.checkBoxDate2Current_CheckedChanged);
			// 
			// EditDateValue
			// 
			this.Controls.Add(this.checkBoxDate2Current);
			this.Controls.Add(this.checkBoxDate1Current);
			this.Controls.Add(this.pkrDate2);
			this.Controls.Add(this.txtDate2);
			this.Controls.Add(this.pkrDate1);
			this.Controls.Add(this.txtDate1);
			this.Controls.Add(this.comboBoxCompareVariants);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.label2);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.Name = "EditDateValue";
			this.Size = new System.Drawing.Size(480, 68);
			this.ResumeLayout(false);

		}


		#region

		internal GALRIRIX.Common.Controls.DatePicker pkrDate1;
		internal System.Windows.Forms.TextBox txtDate1;
		internal GALRIRIX.Common.Controls.DatePicker pkrDate2;
		internal System.Windows.Forms.TextBox txtDate2;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.CheckBox checkBoxDate1Current;
		private System.Windows.Forms.CheckBox checkBoxDate2Current;
		private System.Windows.Forms.ComboBox comboBoxCompareVariants;
		private System.ComponentModel.Container components = null;

		private FilterItemSpec _spec;

		/// <summary>
		/// The filter being edited; until FilterItem is set it stays null and the getter returns
		/// null.
		/// </summary>
		private IDateTimeFilter _field;
		#endregion

		#region Event handlers

		/// <summary>
		/// Shows the second date, its picker, check box and both labels only when the selected
		/// variant is Interval.
		/// </summary>
		private void comboBoxCompareVariants_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			bool secondDateVisible=this.comboBoxCompareVariants.SelectedIndex==(int)CompareDateVariants.Interval;

			this.pkrDate2.Visible=secondDateVisible;
			this.txtDate2.Visible=secondDateVisible;
			this.label1.Visible=secondDateVisible;
			this.label2.Visible=secondDateVisible;
			this.checkBoxDate2Current.Visible=secondDateVisible;
		}

		/// <summary>
		/// Wired to SelectedIndexChanged despite its name; it only raises FilterChanged.
		/// </summary>
		private void comboBoxCompareVariants_TabIndexChanged(object sender, System.EventArgs e)
		{
			if(this.FilterChanged!=null)
			{
				this.FilterChanged(true);
			}
		}

		private void txtDate1_TextChanged(object sender, System.EventArgs e)
		{
			if(this.FilterChanged!=null)
			{
				this.FilterChanged(true);
			}
		}

		private void txtDate2_TextChanged(object sender, System.EventArgs e)
		{
			if(this.FilterChanged!=null)
			{
				this.FilterChanged(true);
			}
		}
		#endregion

		#region IFilterModelRepresentor Members

		public GALRIRIX.Filters.Interface.IFilterItem FilterItem
		{
			get
			{
				// Writes the controls back into _field on each read; both dates are parsed even
				// when hidden or marked current.
				if(this._field!=null)
				{
					this._field.CompareDateVariant=(CompareDateVariants)this.comboBoxCompareVariants.SelectedIndex;
					this._field.Date1=StringUtil.ParseDate(this.txtDate1.Text, true);
					this._field.Date2=StringUtil.ParseDate(this.txtDate2.Text, true);
					this._field.Date1IsCurrent=this.checkBoxDate1Current.Checked;
					this._field.Date2IsCurrent=this.checkBoxDate2Current.Checked;
				}

				return (IFilterItem)this._field;
			}
			set
			{
				this._field=(IDateTimeFilter)value;

				if(this._field!=null)
				{
					this.comboBoxCompareVariants.SelectedIndex=(int)this._field.CompareDateVariant;
					// DateTime.MinValue stands for no date and shows as empty text.
					this.txtDate1.Text=this._field.Date1!=DateTime.MinValue?StringUtil.FormatDate(this._field.Date1):String.Empty;
					this.txtDate2.Text=this._field.Date2!=DateTime.MinValue?StringUtil.FormatDate(this._field.Date2):String.Empty;
					// Visibility is recomputed here because assigning an unchanged SelectedIndex
					// raises no SelectedIndexChanged.
					bool secondDateVisible=this.comboBoxCompareVariants.SelectedIndex==(int)CompareDateVariants.Interval;

					this.txtDate2.Visible=secondDateVisible;
					this.pkrDate2.Visible=secondDateVisible;
					this.checkBoxDate2Current.Visible=secondDateVisible;

					// Setting CheckState fires CheckedChanged, which enables or disables the
					// matching text box and raises FilterChanged.
					this.checkBoxDate1Current.CheckState=(_field.Date1IsCurrent)?(CheckState.Checked):(CheckState.Unchecked);
					this.checkBoxDate2Current.CheckState=(_field.Date2IsCurrent)?(CheckState.Checked):(CheckState.Unchecked);
				}
			}
		}

		public GALRIRIX.Filters.Interface.FilterItemSpec FilterItemSpec
		{
			get
			{
				return this._spec;
			}
			set
			{
				this._spec=value;
			}
		}

		public int ControlHeight
		{
			get
			{
				return 90;
			}
		}
		#endregion

		#region IValidateable Members

		/// <summary>
		/// The host's handler runs on every edit of either text box.
		/// </summary>
		public void InitializeValidation(System.EventHandler handler)
		{
			this.txtDate1.TextChanged+=handler;
			this.txtDate2.TextChanged+=handler;
		}

		public void ValidateControls(GALRIRIX.Common.ValidationContext context)
		{
			context.ValidateRequired(this.txtDate1);
			context.ValidateRequired(this.txtDate2);

			context.ValidateDate(this.txtDate1);
			// context.Validated being false after checking txtDate1 puts txtDate1 first in tab
			// order.
			bool alreadyDisplayed=!context.Validated;
			if(alreadyDisplayed)
			{
				this.SetTabsOrder(true);
			}
			context.ValidateDate(this.txtDate2);
			// Here & on two bools behaves like &&. Example: txtDate1 valid and txtDate2 invalid
			// gives txtDate2 TabIndex 1 and txtDate1 TabIndex 2.
			if(!context.Validated & !alreadyDisplayed)
			{
				this.SetTabsOrder(false);
			}
		}

		/// <summary>
		/// true puts txtDate1 at TabIndex 1 and txtDate2 at 2; false swaps them.
		/// </summary>
		private void SetTabsOrder(bool order)
		{
			this.txtDate1.TabIndex=order?(1):(2);
			this.txtDate2.TabIndex=order?(2):(1);
		}
		#endregion

		/// <summary>
		/// Checking "current" disables the text box but keeps its text, which FilterItem still
		/// parses.
		/// </summary>
		private void checkBoxDate1Current_CheckedChanged(object sender, System.EventArgs e)
		{
			this.txtDate1.Enabled=!this.checkBoxDate1Current.Checked;
			if(this.FilterChanged!=null)
			{
				this.FilterChanged(true);
			}
		}

		private void checkBoxDate2Current_CheckedChanged(object sender, System.EventArgs e)
		{
			this.txtDate2.Enabled=!this.checkBoxDate2Current.Checked;
			if(this.FilterChanged!=null)
			{
				this.FilterChanged(true);
			}
		}
	}
}
