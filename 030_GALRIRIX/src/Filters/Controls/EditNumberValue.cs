/*
 * Edits a numeric filter: a combo picks the compare variant and one or two text boxes hold the
 * values. FilterItem reads and writes the boxes in the form given by the specification's
 * sub-format (integer, decimal or currency), so FilterItemSpec must hold an NFISpec before
 * FilterItem or ValidateControls is used. A change to the combo or to either box raises
 * FilterChanged. InitializeValidation lets the host rerun ValidateControls, which also reorders
 * the two boxes' tab indexes.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using GALRIRIX.Common;
using GALRIRIX.Filters.Common;
using GALRIRIX.Filters.Interface;
using GALRIRIX.Common.DataMap;

namespace GALRIRIX.Filters.Controls
{
	/// <summary>
	/// Summary description for EditNumberValue.
	/// </summary>
	public class EditNumberValue : System.Windows.Forms.UserControl, IFieldValueEditor, IValidateable
	{
		#region Constructor

		public EditNumberValue()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			// Items are added in the order Enum.GetValues returns them. Later the combo position
			// is cast straight to CompareNumberVariants, so each position must equal its variant's
			// enum value: 0, 1, 2 and so on.
			foreach(CompareNumberVariants variant in Enum.GetValues(typeof(CompareNumberVariants)))
				this.comboBoxCompareVariants.Items.Add(CompareVariant.GetName(variant));
			
			comboBoxCompareVariants.TabStop=false;
			// Setting the index here runs SelectedIndexChanged, which hides the second value and
			// its labels unless the first variant is Interval.
			comboBoxCompareVariants.SelectedIndex = 0;
		}

		#endregion Constructor

		#region Fields and properties

		private FilterItemSpec specification; 

		#endregion Fields

		#region	Dispose, Designer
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

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.comboBoxCompareVariants = new System.Windows.Forms.ComboBox();
			this.txtValue = new System.Windows.Forms.TextBox();
			this.txtValue2 = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// comboBoxCompareVariants
			// 
			this.comboBoxCompareVariants.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboBoxCompareVariants.Location = new System.Drawing.Point(10, 10);
			this.comboBoxCompareVariants.Name = "comboBoxCompareVariants";
			this.comboBoxCompareVariants.Size = new System.Drawing.Size(190, 21);
			this.comboBoxCompareVariants.TabIndex = 1;
			this.comboBoxCompareVariants.SelectedIndexChanged += new System.EventHandler(this.comboBoxCompareVariants_SelectedIndexChanged);
			// 
			// txtValue
			// 
			this.txtValue.Location = new System.Drawing.Point(220, 10);
			this.txtValue.MaxLength = 30;
			this.txtValue.Name = "txtValue";
			this.txtValue.Size = new System.Drawing.Size(90, 21);
			this.txtValue.TabIndex = 2;
			this.txtValue.TextChanged += new System.EventHandler(this.txtValue_TextChanged);
			this.txtValue.Text = "";	
			// 
			// txtValue2
			// 
			this.txtValue2.Location = new System.Drawing.Point(340, 10);
			this.txtValue2.MaxLength = 30;
			this.txtValue2.Name = "txtValue2";
			this.txtValue2.Size = new System.Drawing.Size(90, 21);
			this.txtValue2.TabIndex = 3;
			this.txtValue2.TextChanged += new System.EventHandler(this.txtValue2_TextChanged);
			this.txtValue2.Text = "";
			// 
			// label1
			// 
			this.label1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.label1.Location = new System.Drawing.Point(204, 9);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(20, 21);
			this.label1.TabIndex = 0;
			this.label1.Text = "с";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// label2
			// 
			this.label2.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.label2.Location = new System.Drawing.Point(320, 9);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(20, 21);
			this.label2.TabIndex = 10;
			this.label2.Text = "по";
			this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// EditNumberValue
			// 

			this.Controls.Add(this.txtValue2);
			this.Controls.Add(this.txtValue);
			this.Controls.Add(this.comboBoxCompareVariants);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.label2);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.Name = "EditNumberValue";
			this.Size = new System.Drawing.Size(470, 40);
			this.ResumeLayout(false);

		}
		#endregion Component Designer generated code
		#endregion Dispose, Designer

		#region Events
		private void comboBoxCompareVariants_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// The second value box and its range labels show only for Interval; for other
			// variants it keeps its text.
			bool isBetweenVariant = comboBoxCompareVariants.SelectedIndex == 
				(int)CompareNumberVariants.Interval;
			this.txtValue2.Visible = isBetweenVariant;
			this.label1.Visible = isBetweenVariant;
			this.label2.Visible = isBetweenVariant;
			if (FilterChanged!=null)
				FilterChanged(true);

		}
		private void txtValue_TextChanged(object sender, System.EventArgs e)
		{
			if (FilterChanged!=null)
				FilterChanged(true);
		}
		private void txtValue2_TextChanged(object sender, System.EventArgs e)
		{
			if (FilterChanged!=null)
				FilterChanged(true);
		}
		#endregion

		#region IFieldValueEditor Members

		public event OnModify FilterChanged;

		/// <summary>
		/// Casts the specification on each call, so with no specification set this throws.
		/// </summary>
		private NFISpec.NFISubFormat GetSubFormat()
		{
			return ((NFISpec)specification).SubFormat;
		}

		private System.ComponentModel.IContainer components;

		private System.Windows.Forms.Label label1;
		internal System.Windows.Forms.TextBox txtValue;
		internal System.Windows.Forms.TextBox txtValue2;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.ComboBox comboBoxCompareVariants;

		public GALRIRIX.Filters.Interface.IFilterItem FilterItem 
		{
			get
			{
				// A new filter is built on each read. Both boxes are parsed whatever the variant,
				// so with the Decimal sub-format an empty or non-numeric second box makes
				// decimal.Parse throw, even when that box is hidden. A sub-format not listed
				// leaves both values as the new filter has them.
				NumberFieldFilter filter = new NumberFieldFilter((NFISpec)specification,true);
				filter.CompareNumberVariant=(CompareNumberVariants)this.comboBoxCompareVariants.SelectedIndex;
				switch(GetSubFormat())
				{
					case NFISpec.NFISubFormat.Integer:
						filter.ValueToCompareWith = StringUtil.ParseInt(txtValue.Text);
						filter.Value2ToCompareWith= StringUtil.ParseInt(txtValue2.Text.Trim());
						break;
					case NFISpec.NFISubFormat.Decimal:
						filter.ValueToCompareWith = decimal.Parse(txtValue.Text);
						filter.Value2ToCompareWith= decimal.Parse(txtValue2.Text.Trim());
						break;
					case NFISpec.NFISubFormat.Currency:
						filter.ValueToCompareWith = StringUtil.ParseCurrency(txtValue.Text);
						filter.Value2ToCompareWith= StringUtil.ParseCurrency(txtValue2.Text.Trim());
						break;
				}
				return filter;
			}
			set
			{
				// A null value is replaced by a default filter for the specification, so the boxes
				// show its default values. Changing the combo index or either text here raises
				// FilterChanged.
				NumberFieldFilter filt = value!=null? (NumberFieldFilter) value :
					new NumberFieldFilter((NFISpec)specification,true);

				this.comboBoxCompareVariants.SelectedIndex=(int)filt.CompareNumberVariant;
				switch(GetSubFormat())
				{
					case NFISpec.NFISubFormat.Integer:
						this.txtValue.Text  = filt.ValueToCompareWith.ToString();
						this.txtValue2.Text = filt.Value2ToCompareWith.ToString();
						break;
					case NFISpec.NFISubFormat.Decimal:
						this.txtValue.Text  = filt.ValueToCompareWith.ToString();
						this.txtValue2.Text = filt.Value2ToCompareWith.ToString();
						break;
					// Only the currency form goes through StringUtil formatting; the other two
					// forms use the value's own ToString.
					case NFISpec.NFISubFormat.Currency:
						this.txtValue.Text  = StringUtil.FormatCurrency(filt.ValueToCompareWith);
						this.txtValue2.Text = StringUtil.FormatCurrency(filt.Value2ToCompareWith);
						break;
				}
				value=filt;
			}
		}

		public GALRIRIX.Filters.Interface.FilterItemSpec FilterItemSpec 
		{
			get
			{
				return specification;
			}
			set
			{
				specification=value;
			}
		}

		#endregion

		#region Члены IFilterVisualEditor

		public int ControlHeight
		{
			get
			{
				return 70;
			}
		}

		#endregion

		#region	IValidateable Members
		/// <summary>
		/// Each edit in either box reaches this handler as well as FilterChanged.
		/// </summary>
		public void InitializeValidation(EventHandler handler)
		{
			this.txtValue.TextChanged+=handler;
			this.txtValue2.TextChanged+=handler;
		}

		/// <summary>
		/// Both boxes are required, and then each is checked in the sub-format's form. If Validated
		/// is false after the first box's check, the first box gets tab index 1. If it turns false
		/// only after the second box's check, the second box gets tab index 1 instead.
		/// </summary>
		public void ValidateControls(ValidationContext context)
		{
			context.ValidateRequired(this.txtValue);
			context.ValidateRequired(this.txtValue2);
			bool OrderChanged;
			switch(GetSubFormat())                 
			{
				case NFISpec.NFISubFormat.Integer: 
					context.ValidateInteger(this.txtValue);
					OrderChanged = !context.Validated;
					if (OrderChanged)
						SwapTabs(true);
					context.ValidateInteger(this.txtValue2);
					if (!context.Validated && !OrderChanged)
					{
						SwapTabs(false);
						return;
					}
					break;
				case NFISpec.NFISubFormat.Decimal: 
					context.ValidateDecimal(this.txtValue);
					OrderChanged = !context.Validated;
					if (OrderChanged)
						SwapTabs(true);
					context.ValidateDecimal(this.txtValue2);
					if (!context.Validated && !OrderChanged)
					{
						SwapTabs(false);
						return;
					}
					break;
				case NFISpec.NFISubFormat.Currency: 
					context.ValidateCurrency(this.txtValue);
					OrderChanged = !context.Validated;
					if (OrderChanged)
						SwapTabs(true);
					context.ValidateCurrency(this.txtValue2);
					if (!context.Validated  && !OrderChanged)
						SwapTabs(false);
					break;
			}
		}
		/// <summary>
		/// True gives txtValue index 1 and txtValue2 index 2; false gives txtValue2 index 1 and
		/// txtValue index 2. Either way, the box that failed comes first of the two.
		/// </summary>
		private void SwapTabs(bool order)
		{
			this.txtValue.TabIndex	= order? 1:2;
			this.txtValue2.TabIndex	= order? 2:1;
		}
		#endregion
	}
}
