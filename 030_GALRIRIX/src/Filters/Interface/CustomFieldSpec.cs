/*
 * Describes a custom-field filter: the table to join, the name and value columns it compares, a
 * FROM template, and a list lookup for picking the field. CreateField yields a CustomFieldFilter
 * that keeps a reference to this spec, and CreateEditor yields the matching editor control.
 * CloneableGuid and CloneableObject wrap a value so that a filter can clone it and pass the raw
 * value to a SqlParameter through PrepareSQLData.
 */
namespace GALRIRIX.Filters.Interface
{
	[System.Serializable]
	public class CustomFieldSpec : FilterItemSpec
	{
		/// <summary>
		/// List lookup built from the constructor's list arguments and exposed as LookupSpec.
		/// </summary>
		private ListLookupSpec spec;
		private GALRIRIX.Common.DataMap.ITableD table;
		private GALRIRIX.Common.DataMap.UFieldD _Field_Name;
		private GALRIRIX.Common.DataMap.UFieldD _Field_Value;
		private string _Title;
		/// <summary>
		/// Template with a {0} slot that CustomFieldFilter.GetFromParts fills with the alias
		/// suffix.
		/// </summary>
		private string _FromPart;

		public string FromPart { get	{ return _FromPart; } }
		public GALRIRIX.Common.DataMap.UFieldD Field_Name { get	{ return _Field_Name; } }
		public GALRIRIX.Common.DataMap.UFieldD Field_Value { get	{ return _Field_Value; } }
		
		public CustomFieldSpec(FilterItemsSpecs specs, string _Title, GALRIRIX.Common.DataMap.ITableD _table,
								 GALRIRIX.Common.DataMap.UFieldD _Field_Name, GALRIRIX.Common.DataMap.UFieldD _Field_Value, 
								 string ListName, string FieldToShowInList, string FieldToSelect, string _FromPart)
			: base(specs)
		{
			this._Title = _Title;
			this.table = _table;
			this._FromPart = _FromPart;

			this._Field_Name = _Field_Name;
			this._Field_Value = _Field_Value;

			spec = new ListLookupSpec(ListName, FieldToShowInList, FieldToSelect);
		}

		/// <summary>
		/// Differs from the previous constructor only in handing several select fields to the list
		/// lookup.
		/// </summary>
		public CustomFieldSpec(FilterItemsSpecs specs, string _Title, GALRIRIX.Common.DataMap.ITableD _table,
								 GALRIRIX.Common.DataMap.UFieldD _Field_Name, GALRIRIX.Common.DataMap.UFieldD _Field_Value,
								 string ListName, string FieldToShowInList, string[] FieldToSelect, string _FromPart)
			: base(specs)
		{
			this._Title = _Title;
			this.table = _table;
			this._FromPart = _FromPart;

			this._Field_Name = _Field_Name;
			this._Field_Value = _Field_Value;

			spec = new ListLookupSpec(ListName, FieldToShowInList, FieldToSelect);
		}

		#region abstract members

		public override string Title { get { return _Title; } }

		public override IFilterItem CreateField()
		{
			return new CustomFieldFilter(this);
		}
		
		public override IFieldValueEditor CreateEditor(object home)
		{
			return new Controls.EditCustomField(home);			
		}

		#endregion

		public ILookupSpec LookupSpec{ get { return this.spec; } }
		
		#region ISerializable overrides

		/// <summary>
		/// Lets the table description fill TableNames with the tables this filter depends on.
		/// </summary>
		public override void GetMandatoryTables(System.Collections.Hashtable TableNames)
		{
			table.GetTables(TableNames);
		}

		/// <summary>
		/// Keys must match those read by the protected constructor below.
		/// </summary>
		public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			base.GetObjectData (info, context);

			info.AddValue("_Title", this._Title);
			info.AddValue("_FromPart", this._FromPart);
			info.AddValue("_table", this.table);
			info.AddValue("_Field_Name", this._Field_Name);
			info.AddValue("_Field_Value", this._Field_Value);

			info.AddValue("spec", this.spec);
		}

		protected CustomFieldSpec(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context): base (info, context)
		{
			this._Title = info.GetString("_Title");
			this._FromPart = info.GetString("_FromPart");
			this.table = (GALRIRIX.Common.DataMap.ITableD)info.GetValue("_table", typeof(GALRIRIX.Common.DataMap.ITableD));
			this._Field_Name = (GALRIRIX.Common.DataMap.UFieldD)info.GetValue("_Field_Name", typeof(GALRIRIX.Common.DataMap.UFieldD));
			this._Field_Value = (GALRIRIX.Common.DataMap.UFieldD)info.GetValue("_Field_Value", typeof(GALRIRIX.Common.DataMap.UFieldD));
			this.spec = (ListLookupSpec)info.GetValue("spec", typeof(ListLookupSpec));
		}

		#endregion
	}

	/// <summary>
	/// Clone copies the Guid value, so clones do not share state; PrepareSQLData hands the Guid
	/// itself to the parameter.
	/// </summary>
	[System.Serializable]
	public class CloneableGuid: CloneableSQLType, System.ICloneable
	{
		private System.Guid guid;

		public CloneableGuid(System.Guid guid)
		{
			this.guid = guid;
		}

		public override string ToString()
		{
			return guid.ToString();
		}

		public object Clone()
		{
			return new CloneableGuid(this.guid);
		}

		public object PrepareSQLData()
		{
			return guid;
		}
	}

	/// <summary>
	/// Clone wraps the same reference, so the wrapped object is shared between clones rather than
	/// copied.
	/// </summary>
	[System.Serializable]
	public class CloneableObject : CloneableSQLType, System.ICloneable
	{
		private object obj;

		public CloneableObject(object objectToClone)
		{
			this.obj = objectToClone;
		}

		public override string ToString()
		{
			return obj.ToString();
		}

		public object Clone()
		{
			return new CloneableObject(this.obj);
		}

		public object PrepareSQLData()
		{
			return obj;
		}
	}
}
