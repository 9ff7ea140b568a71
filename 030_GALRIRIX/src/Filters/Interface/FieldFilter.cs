using System;
using System.Collections;
using System.Runtime.Serialization;
using GALRIRIX.Common.DataMap;

namespace GALRIRIX.Filters.Interface
{
	/// <summary>
	/// Спецификация фильтра по одному полю таблицы: поле, заголовок и имена для SQL.
	/// </summary>
	[Serializable]
	public abstract class FFilterItemSpec : FilterItemSpec
	{
		public UFieldD map;
		private string _Title;
		/// <summary>
		/// Разделитель значений, заданный при создании фильтра.
		/// </summary>
		public string Separator = "";

		public FFilterItemSpec(FilterItemsSpecs specs, UFieldD map, string _Title) : base(specs)
		{
			this.map = map;
			this._Title = _Title;
		}

		public override string Title { get { return _Title; } }

		public string FieldName { get { return map.Name; } }

		public string ParamName { get { return map.ParameterName; } }

		/// <summary>
		/// The table alias: its name, with "_" and the number when a subfilter joins the table
		/// under a numbered alias (-1 means none).
		/// </summary>
		public string GetTableName(int table_number)
		{
			return table_number < 0 ? map.Table.Name : map.Table.Name + "_" + table_number;
		}

		public override void GetMandatoryTables(Hashtable TableNames)
		{
			map.Table.GetTables(TableNames);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("map", map);
			info.AddValue("_Title", _Title);
			info.AddValue("Separator", Separator);
		}

		protected FFilterItemSpec(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			map = (UFieldD)info.GetValue("map", typeof(UFieldD));
			_Title = info.GetString("_Title");
			Separator = info.GetString("Separator");
		}
	}

	/// <summary>
	/// Условие по одному полю; заголовок и таблицы берутся из спецификации.
	/// </summary>
	[Serializable]
	public abstract class FieldFilter : CustomFilterItem
	{
		private string _Title;

		public FieldFilter()
		{
		}

		public override string Title
		{
			get { return _Title ?? Specification.Title; }
			set { _Title = value; }
		}

		public override string id
		{
			get { return Specification.Title; }
		}

		public override void GetMandatoryTables(Hashtable TableNames)
		{
			Specification.GetMandatoryTables(TableNames);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("_Title", _Title);
		}

		protected FieldFilter(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			_Title = info.GetString("_Title");
		}
	}
}
