/*
 * Builds one SQL filter condition on a custom field whose value lives in the name/value table
 * described by a CustomFieldSpec. PrepareWhereCondition and the two PrepareParameters overloads
 * must be called with the same number, because it both names the table alias (Table_N) and
 * suffixes every parameter name. GetFromParts must get that same index so its join supplies the
 * alias. When CustomFieldId is set, an extra equality on the name column is emitted and a matching
 * parameter is added; otherwise only the value comparison is produced. CompareVariant supplies the
 * comparison text, the parameter pattern and the description for the chosen string variant.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using System.Data.SqlClient;
using GALRIRIX.Common.DataMap;
using GALRIRIX.Common;
using GALRIRIX.Filters.Common;

namespace GALRIRIX.Filters.Interface
{
	[System.Serializable]
	public class CustomFieldFilter : CustomFilterItem, ICustomFieldFilter, ISubFilterItem
	{
		/// <summary>
		/// Held by reference: Clone passes the same spec to the new filter instead of copying it.
		/// </summary>
		protected CustomFieldSpec spec;
		/// <summary>
		/// When null, no name-column condition and no name parameter are emitted.
		/// </summary>
		protected CloneableSQLType _CustomFieldId;
		private string _Title;

		/// <summary>
		/// Taken from the spec title, not from the overridable Title below, so renaming a filter
		/// leaves its id unchanged.
		/// </summary>
		public override string id
		{
			get
			{
				return this.Specification.Title;
			}
		}

		public CustomFieldFilter(CustomFieldSpec spec)
		{
			this.spec = spec;
		}

		#region ICustomFieldFilter members

		public CompareStringVariants CompareStringVariant
		{
			get	{ return _CompareStringVariant; }
			set	{ _CompareStringVariant = value; }
		}
		
		public string ValueToCompareWith
		{
			get	{ return _ValueToCompareWith ; }
			set	{ _ValueToCompareWith = value; }
		}

		public CloneableSQLType CustomFieldId
		{
			get	{ return _CustomFieldId; }
			set	{ _CustomFieldId = value; }
		}

		#endregion

		#region overrides

		public override FilterItemSpec Specification { get	{	return spec;  }	}

		/// <summary>
		/// Falls back to the spec title until a value is set; setting null restores the fallback.
		/// </summary>
		public override string Title
		{
			get
			{
				if (_Title != null)
					return _Title;
				
				return spec.Title;
			}
			set	{ _Title = value; }
		}

		private CompareStringVariants _CompareStringVariant = CompareStringVariants.StartWith;
		private string _ValueToCompareWith = "";


		public override void GetMandatoryTables(System.Collections.Hashtable TableNames)
		{
			spec.GetMandatoryTables(TableNames);
		}

		public override void PrepareDescription(System.Text.StringBuilder text)
		{
			text.AppendFormat(GALRIRIX.Common.DataMap.CompareVariant.GetDescription(this.CompareStringVariant), 
				this.ValueToCompareWith);
		}

		/// <summary>
		/// The table and table_number arguments are not used; the alias comes from number, e.g.
		/// value table Data and number 2 give Data_2.&lt;field&gt;. The name condition is emitted
		/// first and ended with " and " so the value comparison can follow it directly.
		/// </summary>
		public override void PrepareWhereCondition(int number, System.Text.StringBuilder text, GALRIRIX.Common.DataMap.ITableD table, int table_number)
		{
			if (_CustomFieldId != null)
			{
				text.Append(spec.Field_Name.Table.Name).Append("_").Append(number).Append(".").Append(spec.Field_Name.Name);
				text.Append("=").Append(spec.Field_Name.ParameterName + number.ToString());
				text.Append(" and ");
			}

			text.AppendFormat(GALRIRIX.Common.DataMap.CompareVariant.GetWhereCondition(this.CompareStringVariant), 
				spec.Field_Value.Table.Name + "_" + number + "." + spec.Field_Value.Name,
				this.spec.Field_Value.ParameterName + number.ToString());
		}

		/// <summary>
		/// Adds the name parameter under the same null test as PrepareWhereCondition, keeping SQL
		/// and parameters in step. The typed value goes through the variant's format pattern, so
		/// any decoration the variant needs is applied to the value rather than written into the
		/// SQL.
		/// </summary>
		public override void PrepareParameters(int number, System.Collections.ArrayList parameters)
		{
			if (_CustomFieldId != null)
				parameters.Add(new SqlParameter(this.spec.Field_Name.ParameterName + number.ToString(), this._CustomFieldId.PrepareSQLData()));
			string parameter_value;
			

			string pattern = GALRIRIX.Common.DataMap.CompareVariant.GetFormatParameterValue(this.CompareStringVariant);

			parameter_value = string.Format(pattern, this.ValueToCompareWith);

			parameters.Add(new SqlParameter(this.spec.Field_Value.ParameterName + number.ToString(), parameter_value));
		}

		/// <summary>
		/// Adds the same values as the ArrayList overload, keyed by parameter name; Hashtable.Add
		/// throws if one number is reused within the same table.
		/// </summary>
		public override void PrepareParameters(int number, System.Collections.Hashtable parameters)
		{
			if (_CustomFieldId != null)
				parameters.Add(this.spec.Field_Name.ParameterName + number.ToString(), this._CustomFieldId.PrepareSQLData());
			string parameter_value;

			string pattern = GALRIRIX.Common.DataMap.CompareVariant.GetFormatParameterValue(this.CompareStringVariant);

			parameter_value = string.Format(pattern, this.ValueToCompareWith);

			parameters.Add(this.spec.Field_Value.ParameterName + number.ToString(), parameter_value);
		}

		#endregion


		/// <summary>
		/// The id is replaced only when its clone is still a CloneableSQLType. Title is copied
		/// through the property, so cloning an untitled filter fixes the spec title as the clone's
		/// own title.
		/// </summary>
		public override object Clone()
		{
			CustomFieldFilter tmpFilter = new CustomFieldFilter(this.spec);
			tmpFilter.CompareStringVariant = this.CompareStringVariant;
			tmpFilter.ValueToCompareWith = (string)this.ValueToCompareWith.Clone();
			if (this.CustomFieldId == null)
				tmpFilter.CustomFieldId = null;
			else
			{
				object clonedId = this.CustomFieldId.Clone();
				if (clonedId is CloneableSQLType)
					tmpFilter.CustomFieldId = (CloneableSQLType)clonedId;
			}
			tmpFilter.Title = this.Title;
			tmpFilter.IsFilled = this.IsFilled;

			return tmpFilter;
		}

		/// <summary>
		/// Fills the {0} slot of the spec's FROM template with _i; i must equal the number later
		/// passed to PrepareWhereCondition.
		/// </summary>
		public void GetFromParts(ArrayList parts, int i)
		{
			parts.Add(string.Format(spec.FromPart, "_" + i));
		}

		#region ISerializable overrides

		public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			base.GetObjectData (info, context);

			info.AddValue("spec", this.spec);
			info.AddValue("_CompareStringVariant", this._CompareStringVariant.ToString());
			info.AddValue("_ValueToCompareWith", this._ValueToCompareWith);
			info.AddValue("_Title", this._Title);
			info.AddValue("_CustomFieldId", _CustomFieldId);
		}

		protected CustomFieldFilter(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context): base (info, context)
		{
			this.spec = (CustomFieldSpec)info.GetValue("spec", typeof(CustomFieldSpec));
			// The variant is stored by name and parsed back with Enum.Parse, so renaming an enum
			// member breaks reading saved filters.
			CompareStringVariant = (CompareStringVariants)Enum.Parse(typeof(CompareStringVariants), info.GetString("_CompareStringVariant"));
			ValueToCompareWith = info.GetString("_ValueToCompareWith");
			_Title = info.GetString("_Title");
			_CustomFieldId = (CloneableSQLType)info.GetValue("_CustomFieldId", typeof(CloneableSQLType));
		}

		#endregion
	}
}
