/*
 * Date filters: DFISpec describes a date column and produces DateTimeFieldFilter instances. Each
 * filter turns a comparison variant and one or two dates into SQL text, parameters and a readable
 * description. Either date may be flagged as current; the value read from the shared TimeProvider
 * when parameters are prepared then replaces the stored date, so a saved filter keeps tracking
 * today. Parameter names are ParamName plus the condition number plus 1 or 2. The second parameter
 * is bound only for the Interval variant, so the variant's WHERE template may use the second name
 * only in that case.
 */
using System;
using System.Collections;
using System.Text;
using System.Data.SqlClient;
using GALRIRIX.Common;
using GALRIRIX.Common.DataMap;

namespace GALRIRIX.Filters.Interface
{
	[Serializable]
	public class DFISpec: FFilterItemSpec
	{
		/// <summary>
		/// Static and shared by every date filter; replacing it changes the default dates of new
		/// filters and the value used for current-date flags.
		/// </summary>
		public static ITimeProvider TimeProvider = new SimpleTimeProvider();

		public DFISpec(FilterItemsSpecs specs, UFieldD map, string _Title): base (specs, map, _Title)
		{}

		/// <summary>
		/// Like the separator CreateField overloads, this writes Separator on the spec itself, so
		/// it applies to every filter made from it.
		/// </summary>
		public DFISpec(FilterItemsSpecs specs, UFieldD map, string _Title, string separator): base (specs, map, _Title)
		{
			Separator = separator;
		}

		public override IFilterItem CreateField()
		{
			return new DateTimeFieldFilter(this, true);
		}

		public DateTimeFieldFilter CreateField(Common.CompareDateVariants compare, DateTime dateStart, DateTime dateEnd, bool isfilled)
		{
			DateTimeFieldFilter resp = new DateTimeFieldFilter(this, isfilled);
			resp.CompareDateVariant = compare;
			resp.Date1 = dateStart;
			resp.Date2 = dateEnd;
			return resp;
		}

		/// <summary>
		/// Separator is set on this spec, not on the returned filter, so earlier filters made from
		/// the spec see the new value too.
		/// </summary>
		public DateTimeFieldFilter CreateField(Common.CompareDateVariants compare, DateTime dateStart, DateTime dateEnd,
													bool isfilled, string separator)
		{
			Separator = separator;

			DateTimeFieldFilter resp = new DateTimeFieldFilter(this, isfilled);
			resp.CompareDateVariant = compare;
			resp.Date1 = dateStart;
			resp.Date2 = dateEnd;
			return resp;
		}

		/// <summary>
		/// Single-date overloads leave Date2 at its default of today's date.
		/// </summary>
		public DateTimeFieldFilter CreateField(Common.CompareDateVariants compare, DateTime date, bool isfilled)
		{
			DateTimeFieldFilter resp = new DateTimeFieldFilter(this, isfilled);
			resp.CompareDateVariant = compare;
			resp.Date1 = date;
			return resp;
		}

		public DateTimeFieldFilter CreateField(Common.CompareDateVariants compare, DateTime date, bool isfilled, string separator)
		{
			Separator = separator;

			DateTimeFieldFilter resp = new DateTimeFieldFilter(this, isfilled);
			resp.CompareDateVariant = compare;
			resp.Date1 = date;
			return resp;
		}


		public override IFieldValueEditor CreateEditor(object home)
		{
			return new Controls.EditDateValue();			
		}

		protected DFISpec(	
			System.Runtime.Serialization.SerializationInfo info, 
			System.Runtime.Serialization.StreamingContext context): base (info, context)
		{}
	}

	[Serializable]
	public class DateTimeFieldFilter : FieldFilter, IDateTimeFilter
	{
		#region private fields

		private Common.CompareDateVariants _CompareDateVariant = Common.CompareDateVariants.LessEqual;
		/// <summary>
		/// Both defaults are today's date without time, read once when the filter is constructed.
		/// </summary>
		private System.DateTime _Date1 = DFISpec.TimeProvider.Now.Date;
		private System.DateTime _Date2 = DFISpec.TimeProvider.Now.Date;
		/// <summary>
		/// When true, the stored date is ignored for parameters and the description shows a
		/// current-date placeholder instead.
		/// </summary>
		private bool _Date1IsCurrent;
		private bool _Date2IsCurrent;
		protected DFISpec FieldSpec;

		#endregion

		public DateTimeFieldFilter(DFISpec FieldSpec, bool isfilled)
		{
			this.FieldSpec = FieldSpec;
			this.IsFilled = isfilled;
		}

		#region public properties

		public Common.CompareDateVariants CompareDateVariant
		{
			get { return _CompareDateVariant; }
			set { _CompareDateVariant = value; }
		}

		public System.DateTime Date1
		{
			get { return _Date1; }
			set { _Date1 = value; }
		}

		public System.DateTime Date2
		{
			get { return _Date2; }
			set { _Date2 = value; }
		}

		public bool Date1IsCurrent
		{
			get { return _Date1IsCurrent; }
			set { _Date1IsCurrent = value; }
		}

		public bool Date2IsCurrent
		{
			get { return _Date2IsCurrent; }
			set { _Date2IsCurrent = value; }
		}

		#endregion

		#region IFieldItem implementation

		public override FilterItemSpec Specification { get { return this.FieldSpec; } }

		#endregion

		#region abstract members

		public override void PrepareDescription(System.Text.StringBuilder text)
		{
			string date1, date2;
			date1 = Date1IsCurrent ? "[текущая дата]" : this.Date1.ToShortDateString();
			date2 = Date2IsCurrent ? "[текущая дата]" : this.Date2.ToShortDateString();
			text.AppendFormat(GALRIRIX.Common.DataMap.CompareVariant.GetDescription(this.CompareDateVariant), date1, date2);
		}

		/// <summary>
		/// Both parameter names are always passed to the template; e.g. ParamName p and number 3
		/// give p31 and p32. The table alias comes from GetTableName(table_number).
		/// </summary>
		public override void PrepareWhereCondition(int number, System.Text.StringBuilder text, ITableD table, int table_number)
		{
			text.AppendFormat(GALRIRIX.Common.DataMap.CompareVariant.GetWhereCondition(this.CompareDateVariant),
				this.FieldSpec.GetTableName(table_number) + "." + this.FieldSpec.FieldName,
				this.FieldSpec.ParamName + number.ToString() + "1",
				this.FieldSpec.ParamName + number.ToString() + "2");
		}

		/// <summary>
		/// Dates are cut to midnight before binding, so no time of day reaches the query. A current
		/// flag reads TimeProvider.Now on every call, so parameters prepared on different days
		/// differ.
		/// </summary>
		public override void PrepareParameters(int number, ArrayList parameters)
		{
			DateTime param1, param2;

			DateTime date1 = (this.Date1IsCurrent) ? DFISpec.TimeProvider.Now : Date1;
			param1 = date1.Date;

			DateTime date2 = (this.Date2IsCurrent) ? DFISpec.TimeProvider.Now : Date2;
			param2 = date2.Date;
		
			parameters.Add(new SqlParameter(this.FieldSpec.ParamName + number.ToString() + "1", param1));

			// Only Interval binds the second date; every other variant gets a single parameter.
			if (this.CompareDateVariant == Common.CompareDateVariants.Interval)
				parameters.Add(new SqlParameter(this.FieldSpec.ParamName + number.ToString() + "2", param2));
		}

		/// <summary>
		/// Hashtable.Add throws if two conditions share a number.
		/// </summary>
		public override void PrepareParameters(int number, Hashtable parameters)
		{
			DateTime param1, param2;

			DateTime date1 = (this.Date1IsCurrent) ? DFISpec.TimeProvider.Now : Date1;
			param1 = date1.Date;

			DateTime date2 = (this.Date2IsCurrent) ? DFISpec.TimeProvider.Now : Date2;
			param2 = date2.Date;
		
			parameters.Add(this.FieldSpec.ParamName + number.ToString() + "1", param1);

			if (this.CompareDateVariant == Common.CompareDateVariants.Interval)
				parameters.Add(this.FieldSpec.ParamName + number.ToString() + "2", param2);
		}
		#endregion

		#region ICloneable implementation
		/// <summary>
		/// FieldSpec is shared with the clone, not copied.
		/// </summary>
		public override object Clone()
		{
			DateTimeFieldFilter filter = new DateTimeFieldFilter(this.FieldSpec, this.IsFilled);

			filter.CompareDateVariant = CompareDateVariant;
			filter.Date1 = Date1;
			filter.Date2 = Date2;
			filter.Date1IsCurrent = Date1IsCurrent;
			filter.Date2IsCurrent = Date2IsCurrent;

			return filter;
		}
		#endregion
		#region ISerializable overrides

		public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			base.GetObjectData (info, context);

			info.AddValue("FieldSpec", this.FieldSpec);
			info.AddValue("CompareDateVariant", this.CompareDateVariant);
			info.AddValue("Date1", this.Date1);
			info.AddValue("Date2", this.Date2);
			info.AddValue("Date1IsCurrent", this.Date1IsCurrent);
			info.AddValue("Date2IsCurrent", this.Date2IsCurrent);
		}
		
		protected DateTimeFieldFilter(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context): base (info, context)
		{
			FieldSpec = (DFISpec)info.GetValue("FieldSpec", typeof(DFISpec));
			// CompareDateVariant is written as the enum value and read back as a string that is
			// parsed by name.
			CompareDateVariant = (Common.CompareDateVariants)Enum.Parse(typeof(Common.CompareDateVariants), info.GetString("CompareDateVariant"));
			Date1 = info.GetDateTime("Date1");
			Date2 = info.GetDateTime("Date2");
			Date1IsCurrent = info.GetBoolean("Date1IsCurrent");
			Date2IsCurrent = info.GetBoolean("Date2IsCurrent");
		}

		#endregion
	}
}
