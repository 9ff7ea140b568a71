/*
 * Lookup filters that match a column against a set of chosen values. ALookupFISpec holds the
 * column mapping and creates LookupFieldFilter instances and the lookup editor. LookupEISpec takes
 * its choices from an enum through EnumLookupSpec, while LookupFISpec takes them from a named list
 * through ListLookupSpec. A LookupFieldFilter keeps the chosen items in ValuesToCompareWith and
 * asks its spec's LookupSpec to turn each one into display text or into the value bound as a SQL
 * parameter. The WHERE text and the parameters use the same index i for each item, so both must be
 * built from the same list in the same order.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using GALRIRIX.Common.DataMap;
using GALRIRIX.Common;
using GALRIRIX.Filters.Common;
using System.Data.SqlClient;

namespace GALRIRIX.Filters.Interface
{
	[Serializable]
	public abstract class ALookupFISpec: FFilterItemSpec
	{
		public ALookupFISpec(FilterItemsSpecs specs, UFieldD map, string _Title): base (specs, map, _Title)
		{}
		/// <summary>
		/// The filter calls this both for display text and for parameter values.
		/// </summary>
		public abstract ILookupSpec LookupSpec { get; }
		public override IFilterItem CreateField()
		{
			return new LookupFieldFilter(this, false);
		}

		/// <summary>
		/// Sets Separator on this shared spec, so every filter made from it uses the new value.
		/// </summary>
		public IFilterItem CreateField(string separator)
		{
			Separator = separator;
			return new LookupFieldFilter(this, false);
		}

		public override IFieldValueEditor CreateEditor(object home)
		{
			return new Controls.EditLookupValue(home);
		}
		/// <summary>
		/// The added item is an EnumLookupSpec.Item built from the attribute on the argument; the
		/// two-value overload below produces an OR of two equalities.
		/// </summary>
		public LookupFieldFilter CreateField(object type, bool isfilled)
		{
			LookupFieldFilter resp = new LookupFieldFilter(this, isfilled);
			resp.ValuesToCompareWith.Add(new EnumLookupSpec.Item(CodeAndDescriptionAttribute.GetDescription(type), CodeAndDescriptionAttribute.GetCode(type)));
			return resp;
		}

		public LookupFieldFilter CreateField(object type1, object type2, bool isfilled)
		{
			LookupFieldFilter resp = new LookupFieldFilter(this, isfilled);
			resp.ValuesToCompareWith.Add(new EnumLookupSpec.Item(CodeAndDescriptionAttribute.GetDescription(type1), CodeAndDescriptionAttribute.GetCode(type1)));
			resp.ValuesToCompareWith.Add(new EnumLookupSpec.Item(CodeAndDescriptionAttribute.GetDescription(type2), CodeAndDescriptionAttribute.GetCode(type2)));
			return resp;
		}
		public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			base.GetObjectData (info, context);
		}

		protected ALookupFISpec(	
			System.Runtime.Serialization.SerializationInfo info, 
			System.Runtime.Serialization.StreamingContext context): base (info, context)
		{}

	}

	[Serializable]
	public class LookupEISpec : ALookupFISpec
	{
		/// <summary>
		/// Serialized separately even though spec is built from the same type.
		/// </summary>
		private Type enum_type;
		private EnumLookupSpec spec;

		public LookupEISpec(FilterItemsSpecs specs, UFieldD map, string _Title, Type enum_type): base (specs, map, _Title)
		{
			this.enum_type = enum_type;
			spec = new EnumLookupSpec(enum_type);
		}

		public LookupEISpec(FilterItemsSpecs specs, UFieldD map, string _Title, Type enum_type, string separator): base (specs, map, _Title)
		{
			Separator = separator;

			this.enum_type = enum_type;
			spec = new EnumLookupSpec(enum_type);
		}

		public override ILookupSpec LookupSpec
		{
			get
			{
				return this.spec;
			}
		}

		public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			base.GetObjectData (info, context);
			info.AddValue("enum_type", this.enum_type);
			info.AddValue("spec", this.spec);
		}
		
		protected LookupEISpec(	System.Runtime.Serialization.SerializationInfo info, 
							System.Runtime.Serialization.StreamingContext context): base (info, context)
		{
			enum_type = (System.Type)info.GetValue("enum_type", typeof(Type));
			spec = (EnumLookupSpec)info.GetValue("spec", typeof(EnumLookupSpec));
		}

	}

	[Serializable]
	public class LookupFISpec : ALookupFISpec
	{
		private ListLookupSpec spec;

		public LookupFISpec(FilterItemsSpecs specs, UFieldD map, string _Title, string ListName, string FieldToShowInList,
							string FieldToSelect): base (specs, map, _Title)
		{
			spec = new ListLookupSpec(ListName, FieldToShowInList, FieldToSelect);
		}

		public LookupFISpec(FilterItemsSpecs specs, UFieldD map, string _Title, string ListName, string FieldToShowInList,
							string FieldToSelect, string separator): base (specs, map, _Title)
		{
			Separator = separator;

			spec = new ListLookupSpec(ListName, FieldToShowInList, FieldToSelect);
		}

		public LookupFISpec(FilterItemsSpecs specs, UFieldD map, string _Title, string ListName, string FieldToShowInList,
							string[] FieldToSelect): base (specs, map, _Title)
		{
			spec = new ListLookupSpec(ListName, FieldToShowInList, FieldToSelect);
		}

		public override ILookupSpec LookupSpec
		{
			get
			{
				return this.spec;
			}
		}

		public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			base.GetObjectData (info, context);
			info.AddValue("spec", this.spec);
		}
		
		protected LookupFISpec(	
			System.Runtime.Serialization.SerializationInfo info, 
			System.Runtime.Serialization.StreamingContext context): base (info, context)
		{
			spec = (ListLookupSpec)info.GetValue("spec", typeof(ListLookupSpec));
		}

	}

	[Serializable]
	public class LookupFieldFilter : FieldFilter
	{
		private ALookupFISpec FieldSpec;

		public override FilterItemSpec Specification { get { return this.FieldSpec; } }

		/// <summary>
		/// Replaced wholesale by Clone and by deserialization; items must be of the kind this
		/// spec's LookupSpec accepts.
		/// </summary>
		public ArrayList ValuesToCompareWith = new ArrayList();

		public LookupFieldFilter(ALookupFISpec FieldSpec, bool isfilled)
		{
			this.FieldSpec = FieldSpec;
			this.IsFilled = isfilled;
		}

		/// <summary>
		/// The wording depends on the count: no items gives an "any value" note, one item is shown
		/// alone, two are joined with a Russian "or", and more are listed comma-separated in
		/// brackets.
		/// </summary>
		public override void PrepareDescription(System.Text.StringBuilder text)
		{
			int ListCount = this.ValuesToCompareWith.Count;
			if (ListCount == 0)
			{
				text.Append(" - любое значение (бессмысленный фильтр)");
				return;
			}
			if (ListCount == 1)
			{ 
				object member = this.FieldSpec.LookupSpec.GetMemberToShowInList(this.ValuesToCompareWith[0]);
				text.Append(" - ").Append(member);
				return;
			}
			if (ListCount == 2)
			{
				object member1 = this.FieldSpec.LookupSpec.GetMemberToShowInList(this.ValuesToCompareWith[0]);
				object member2 = this.FieldSpec.LookupSpec.GetMemberToShowInList(this.ValuesToCompareWith[1]);
			
                text.Append(" - ").Append(member1).Append(" либо ").Append(member2);
				return;
			}
			text.Append(" - из списка (");
			Delimitator delimitor = new Delimitator(text, ", ");
			foreach(object item in this.ValuesToCompareWith)
			{
				delimitor.SafeAppendDelimiter();
				object member = this.FieldSpec.LookupSpec.GetMemberToShowInList(item);
				text.Append(member);
			};
			text.Append(")");
		}

		/// <summary>
		/// Builds one equality per item joined by or; e.g. ParamName p, number 3 and two items give
		/// (T.f = p3_0 or T.f = p3_1), with T from GetTableName. An empty list yields (0=0), which
		/// matches every row and needs no parameters.
		/// </summary>
		public override void PrepareWhereCondition(int number, System.Text.StringBuilder text, ITableD table, int table_number)
		{
			text.Append("(");
			Delimitator delimitor = new Delimitator(text, " or ");
			if (this.ValuesToCompareWith.Count == 0)
			{
				text.Append("0=0");
			}
			else
			{
				for (int i = 0; i < this.ValuesToCompareWith.Count; i++)
				{
					delimitor.SafeAppendDelimiter();
					text.Append(this.FieldSpec.GetTableName(table_number)).Append(".").Append(this.FieldSpec.FieldName);
					text.Append(" = ").Append(this.FieldSpec.ParamName).Append(number).Append("_").Append(i);
				}
			}
			text.Append(")");
		}

		/// <summary>
		/// Names match the WHERE text: p, number 3 and the second item give p3_1. The bound value
		/// is whatever LookupSpec.GetMemberToSelect returns for the item.
		/// </summary>
		public override void PrepareParameters(int number, ArrayList parameters)
		{
			int i = 0;

			foreach (object element in ValuesToCompareWith)
			{
				parameters.Add(new SqlParameter(this.FieldSpec.ParamName + number.ToString() + "_"+ i.ToString(), 
					this.FieldSpec.LookupSpec.GetMemberToSelect(element)));
				i++;
			}
		}

		/// <summary>
		/// Hashtable.Add throws if the same number is reused.
		/// </summary>
		public override void PrepareParameters(int number, Hashtable parameters)
		{
			int i = 0;

			foreach (object element in ValuesToCompareWith)
			{
				parameters.Add(this.FieldSpec.ParamName + number.ToString() + "_" + i.ToString(), 
				this.FieldSpec.LookupSpec.GetMemberToSelect(element));
				i++;
			}
		}

		/// <summary>
		/// ArrayList.Clone is shallow: the clone gets its own list, but the item objects are
		/// shared.
		/// </summary>
		public override object Clone()
		{
			LookupFieldFilter tmpFilter = new LookupFieldFilter(this.FieldSpec,this.IsFilled);
			tmpFilter.ValuesToCompareWith = (ArrayList)this.ValuesToCompareWith.Clone();
			return tmpFilter;
		}
		#region ISerializable overrides

		/// <summary>
		/// Keys must match those read by the protected constructor below.
		/// </summary>
		public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			base.GetObjectData (info, context);

			info.AddValue("FieldSpec", this.FieldSpec);
			info.AddValue("ValuesToCompareWith", this.ValuesToCompareWith);
		}
		
		protected LookupFieldFilter(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context): base (info, context)
		{
			FieldSpec = (ALookupFISpec)info.GetValue("FieldSpec", typeof(ALookupFISpec));
			ValuesToCompareWith = (ArrayList)info.GetValue("ValuesToCompareWith", typeof(ArrayList));
		}

		#endregion
	}
}
