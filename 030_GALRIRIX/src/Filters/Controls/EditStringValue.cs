/*
 * Edits a string filter with a compare-variant combo and one text box. It keeps the filter object
 * passed to the FilterItem setter. On each read it writes the combo position and the text back
 * into that same object, so reading returns null until a filter has been set. The constructor can
 * leave the EndWith variant out of the combo, and validation does nothing.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using GALRIRIX.Filters.Common;
using GALRIRIX.Filters.Interface;
using GALRIRIX.Common;

namespace GALRIRIX.Filters.Controls
{
	/// <summary>
	/// Summary description for EditStringValue.
	/// </summary>
	public class EditStringValue : System.Windows.Forms.UserControl, IFieldValueEditor, IValidateable
	{
		#region Constructor

		/// <summary>
		/// Shows every variant, EndWith included.
		/// </summary>
		public EditStringValue():this(true)
		{
		}
		private bool _showendwith=true;
		public EditStringValue(bool visibleCompareVariantEndWith)
		{
			_showendwith=visibleCompareVariantEndWith;
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			// FilterItem casts between the combo position and CompareStringVariants in both
			// directions, so each position has to equal its variant's enum value.
			foreach(CompareStringVariants variant in Enum.GetValues(typeof(CompareStringVariants)))
				if (_showendwith || variant!=CompareStringVariants.EndWith)
					comboBoxCompareVariants.Items.Add(GALRIRIX.Common.DataMap.CompareVariant.GetName(variant));
			
			comboBoxCompareVariants.TabStop=false;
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
			this.txtValue = new System.Windows.Forms.TextBox();
			this.comboBoxCompareVariants = new System.Windows.Forms.ComboBox();
			this.SuspendLayout();
			// 
			// txtValue
			// 
			this.txtValue.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
			this.txtValue.Location = new System.Drawing.Point(168, 10);
			this.txtValue.MaxLength = 255;
			this.txtValue.Name = "txtValue";
			this.txtValue.Size = new System.Drawing.Size(292, 21);
			this.txtValue.TabIndex = 1;
			this.txtValue.Text = "";
			this.txtValue.TextChanged += new EventHandler(this.txtValue_TextChanged);
			// 
			// comboBoxCompareVariants
			// 
			this.comboBoxCompareVariants.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboBoxCompareVariants.Location = new System.Drawing.Point(10, 10);
			this.comboBoxCompareVariants.Name = "comboBoxCompareVariants";
			this.comboBoxCompareVariants.Size = new System.Drawing.Size(150, 21);
			this.comboBoxCompareVariants.TabIndex = 0;
			this.comboBoxCompareVariants.SelectedIndexChanged += new EventHandler(this.comboBoxCompareVariants_SelectedIndexChanged);
			// 
			// EditStringValue
			// 
			
			this.Controls.Add(this.comboBoxCompareVariants);
			this.Controls.Add(this.txtValue);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.Name = "EditStringValue";
			this.Size = new System.Drawing.Size(470, 40);
			this.ResumeLayout(false);

		}
		#endregion Component Designer generated code

		#endregion Dispose, Designer

		#region Events

		private void comboBoxCompareVariants_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (FilterChanged!=null)
				FilterChanged(true);
		}

		private void txtValue_TextChanged(object sender, System.EventArgs e)
		{
			if (FilterChanged!=null)
				FilterChanged(true);
		}

		#endregion

		#region IFieldValueEditor Members

		public event OnModify FilterChanged;

		
		private System.ComponentModel.IContainer components;

		internal System.Windows.Forms.TextBox txtValue;
		private System.Windows.Forms.ComboBox comboBoxCompareVariants;
		/// <summary>
		/// Holds the filter last set through FilterItem; reads change this object in place rather
		/// than making a new one.
		/// </summary>
		private IStringFilter filt;

		public GALRIRIX.Filters.Interface.IFilterItem FilterItem 
		{
			get
			{
				if (this.filt!=null)
				{
				this.filt.CompareStringVariant=(CompareStringVariants)this.comboBoxCompareVariants.SelectedIndex;
				this.filt.ValueToCompareWith=txtValue.Text;
				}
				return (IFilterItem)filt;

			}
			set
			{
				// A value that is not an IStringFilter throws InvalidCastException here. A null
				// value clears the stored filter but leaves the combo and the text as they were.
				this.filt=(IStringFilter)value;
				if (filt!=null)
				{
					this.comboBoxCompareVariants.SelectedIndex=(int)filt.CompareStringVariant;
					this.txtValue.Text=filt.ValueToCompareWith;
				}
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

	
		#region IValidateable Members

		public void InitializeValidation(EventHandler handler)
		{
	
		}

		public void ValidateControls(ValidationContext context)
		{
			
		}

		#endregion

	}
}
