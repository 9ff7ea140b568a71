/*
 * Shows each row of a lookup as an item in a checked, sorted list and turns the checked rows into
 * a lookup filter. FilterItemSpec must be set before FilterItem is set. Filling the list asks the
 * specification's lookup spec for the rows, passing the home object from the constructor, and for
 * each row's select and display members. Reading FilterItem builds a new filter from the checked
 * items on each call. Selecting an item raises FilterChanged, and validation does nothing.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using GALRIRIX.Common;
using GALRIRIX.Filters.Common;
using GALRIRIX.Filters.Interface;

namespace GALRIRIX.Filters.Controls
{
	/// <summary>
	/// Summary description for EditLookupValue.
	/// </summary>
	public class EditLookupValue : System.Windows.Forms.UserControl, IFieldValueEditor,IValidateable
	{
		#region Constructor

		public EditLookupValue(object home)
		{
			this.home=home;
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		#endregion

		#region Fields and properties

		/// <summary>
		/// This is set only through FilterItemSpec, which casts the value, so a specification of
		/// another type fails there with an InvalidCastException.
		/// </summary>
		private ALookupFISpec specification; 
		
		#endregion

		#region	Dispose, Designer
		private object home;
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
			this.listLookupValues = new System.Windows.Forms.CheckedListBox();
			this.SuspendLayout();
			// 
			// listLookupValue
			// 
			this.listLookupValues.CheckOnClick = true;
			this.listLookupValues.Dock = System.Windows.Forms.DockStyle.Fill;
			this.listLookupValues.IntegralHeight = false;
			this.listLookupValues.Location = new System.Drawing.Point(0, 0);
			this.listLookupValues.Name = "listLookupValues";
			this.listLookupValues.Size = new System.Drawing.Size(360, 288);
			this.listLookupValues.Sorted = true;
			this.listLookupValues.TabIndex = 0;
			this.listLookupValues.SelectedValueChanged += new System.EventHandler(this.listLookupValues_SelectedValueChanged);
			// 
			// EditLookupValue
			// 
			this.Controls.Add(this.listLookupValues);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.Name = "EditLookupValue";
			this.Size = new System.Drawing.Size(360, 288);
			this.ResumeLayout(false);

		}
		#endregion

		#endregion Dispose, Designer

		#region IFieldValueEditor Members

		public event OnModify FilterChanged;
		internal System.Windows.Forms.CheckedListBox listLookupValues;
		private System.ComponentModel.IContainer components;

		public GALRIRIX.Filters.Interface.IFilterItem FilterItem 
		{
			get
			{
				LookupFieldFilter filter = new LookupFieldFilter(specification,true);
				foreach(EditLookupValue.EditLookupValueItem obj in this.listLookupValues.CheckedItems)
					filter.ValuesToCompareWith.Add(obj.ID);
				return filter;
			}
			set
			{
				IList list = specification.LookupSpec.PrepareListForCombo(home);
				
				foreach(object obj in list)
				{
					object id	 = specification.LookupSpec.GetMemberToSelect(obj);
					object display = specification.LookupSpec.GetMemberToShowInList(obj);

					bool selected=false;
					
					// A null value leaves every row unchecked.
					if (value!=null)
					{
						LookupFieldFilter filt = (LookupFieldFilter)value;
						foreach(object id2 in filt.ValuesToCompareWith)
						{
							// Each item keeps its whole row as ID, so the stored values are rows.
							// Both sides are therefore passed through GetMemberToSelect and
							// compared by that member.
							object id_b2 = specification.LookupSpec.GetMemberToSelect(id2);
							if (id.Equals(id_b2))
							{
								selected=true;
								break;
							}
						}
					}
					// A row with a null display member gets no item, so it can never be checked or
					// end up in the filter.
					if (display!=null)
					{
						this.listLookupValues.Items.Add(new EditLookupValueItem(obj,display.ToString()),selected);
					}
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
				specification=(ALookupFISpec)value;
			}
		}

		/// <summary>
		/// Pairs a lookup row with its display text. ToString returns the text, so the
		/// CheckedListBox shows and sorts the items by it.
		/// </summary>
		internal class EditLookupValueItem
		{
			public EditLookupValueItem(object id,string text)
			{
				this.ID=id;
				this.Text=text;
			}

			internal object ID;
			internal string Text;

			public override string ToString()
			{
				return Text;
			}
		}

		#endregion

		#region IFilterVisualEditor Members
		public int ControlHeight
		{
			get
			{
				return 180;
			}
		}
		#endregion

		#region Events
		private void listLookupValues_SelectedValueChanged(object sender, System.EventArgs e)
		{
			if (FilterChanged!=null)
				FilterChanged(true);
		}

		#endregion
			#region	IValidateable members
		public void InitializeValidation(EventHandler handler)
		{
		}

		public void ValidateControls(ValidationContext context)
		{
		}

		#endregion

	}
}
