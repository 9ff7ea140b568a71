/*
 * Lets a yes/no field be used in a database filter: the spec creates the condition and its editor,
 * and the condition writes an equality on the field plus a matching parameter holding
 * ValueToCompareWith. The parameter name is built the same way in the WHERE text and in both
 * PrepareParameters overloads, so each condition's position number gives matching names.
 */
using System;
using System.Collections;
using System.Data.SqlClient;
using System.Runtime.Serialization;
using System.Text;
using GALRIRIX.Common.DataMap;

namespace GALRIRIX.Filters.Interface
{
	/// <summary>
	/// Спецификация фильтра для логического поля (да/нет)
	/// </summary>
	[Serializable]
	public class BFISpec : FFilterItemSpec
	{
		public BFISpec(FilterItemsSpecs specs, UFieldD map, string _Title) : base(specs, map, _Title)
		{
		}

		public override IFilterItem CreateField()
		{
			// New conditions start filled, so CustomDBFilter.CustomItemCount does not count them,
			// and they compare with true until ValueToCompareWith changes.
			return new BooleanFieldFilter(this, true);
		}

		public override IFieldValueEditor CreateEditor(object home)
		{
			return new GALRIRIX.Filters.Controls.EditBooleanValue();
		}

		protected BFISpec(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}
	}

	/// <summary>
	/// Условие "поле равно да/нет".
	/// </summary>
	[Serializable]
	public class BooleanFieldFilter : FieldFilter
	{
		protected BFISpec FieldSpec;
		public bool ValueToCompareWith = true;

		public BooleanFieldFilter(BFISpec FieldSpec, bool isfilled)
		{
			this.FieldSpec = FieldSpec;
			this.IsFilled = isfilled;
		}

		public override FilterItemSpec Specification
		{
			get { return FieldSpec; }
		}

		public override void PrepareDescription(StringBuilder text)
		{
			text.Append(ValueToCompareWith ? "да" : "нет");
		}

		public override void PrepareWhereCondition(int number, StringBuilder text, ITableD table, int table_number)
		{
			// CustomDBFilter passes table_number -1, giving the bare table name; condition number
			// 2 gets parameter ParamName followed by "21".
			text.AppendFormat("{0} = {1}", FieldSpec.GetTableName(table_number) + "." + FieldSpec.FieldName, FieldSpec.ParamName + number.ToString() + "1");
		}

		public override void PrepareParameters(int number, ArrayList parameters)
		{
			// This name must stay identical to the one written in PrepareWhereCondition, or the
			// query names a parameter that is never supplied.
			parameters.Add(new SqlParameter(FieldSpec.ParamName + number.ToString() + "1", this.ValueToCompareWith));
		}

		public override void PrepareParameters(int number, Hashtable parameters)
		{
			parameters.Add(FieldSpec.ParamName + number.ToString() + "1", this.ValueToCompareWith);
		}

		public override object Clone()
		{
			// The copy shares the spec and keeps IsFilled and the compared value.
			BooleanFieldFilter t = new BooleanFieldFilter(FieldSpec, this.IsFilled);
			t.ValueToCompareWith = this.ValueToCompareWith;
			return t;
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			// These keys must match those read back in the serialization constructor below.
			info.AddValue("FieldSpec", this.FieldSpec);
			info.AddValue("ValueToCompareWith", this.ValueToCompareWith);
		}

		protected BooleanFieldFilter(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			this.FieldSpec = (BFISpec)info.GetValue("FieldSpec", typeof(BFISpec));
			this.ValueToCompareWith = info.GetBoolean("ValueToCompareWith");
		}
	}
}
