using System;
using System.Collections;
using System.Text;
using GALRIRIX.Common.DataMap;

namespace GALRIRIX.Filters.Interface
{
	/// <summary>
	/// A filter over the fields its specification offers: a list of conditions that together
	/// give the WHERE text, its parameters, the FROM parts of subfilters and a description.
	/// Condition i gets parameter number i, so its text and its parameters match.
	/// </summary>
	[Serializable]
	public class CustomDBFilter
	{
		private FilterItemsSpecs _FieldSpecificators;
		private ArrayList _FieldFilters = new ArrayList();

		public CustomDBFilter(FilterItemsSpecs specs)
		{
			_FieldSpecificators = specs;
		}

		/// <summary>
		/// A copy whose conditions are clones, sharing the specification.
		/// </summary>
		public CustomDBFilter(CustomDBFilter filter)
		{
			_FieldSpecificators = filter._FieldSpecificators;
			foreach (ICloneable item in filter._FieldFilters)
				_FieldFilters.Add(item.Clone());
		}

		public FilterItemsSpecs FieldSpecificators
		{
			get { return _FieldSpecificators; }
		}

		public ArrayList FieldFilters
		{
			get { return _FieldFilters; }
			set { _FieldFilters = value; }
		}

		/// <summary>
		/// Conditions whose value is asked each time the filter is applied.
		/// </summary>
		public int CustomItemCount
		{
			get
			{
				int count = 0;
				foreach (CustomFilterItem item in _FieldFilters)
					if (!item.IsFilled)
						count++;
				return count;
			}
		}

		/// <summary>
		/// Each condition in parentheses, joined with AND; nothing when there are none.
		/// </summary>
		public void PrepareWhereCondition(StringBuilder text, ITableD table)
		{
			for (int i = 0; i < _FieldFilters.Count; i++)
			{
				if (i > 0)
					text.Append(" AND ");
				text.Append("(");
				((IFilterItem)_FieldFilters[i]).PrepareWhereCondition(i, text, table, -1);
				text.Append(")");
			}
		}

		public void PrepareParameters(ArrayList parameters)
		{
			for (int i = 0; i < _FieldFilters.Count; i++)
				((IFilterItem)_FieldFilters[i]).PrepareParameters(i, parameters);
		}

		public void PrepareParameters(Hashtable parameters)
		{
			for (int i = 0; i < _FieldFilters.Count; i++)
				((IFilterItem)_FieldFilters[i]).PrepareParameters(i, parameters);
		}

		public void GetFromParts(ArrayList parts)
		{
			for (int i = 0; i < _FieldFilters.Count; i++)
				if (_FieldFilters[i] is ISubFilterItem)
					((ISubFilterItem)_FieldFilters[i]).GetFromParts(parts, i);
		}

		public void GetMandatoryTables(Hashtable TableNames)
		{
			foreach (IFilterItem item in _FieldFilters)
				item.GetMandatoryTables(TableNames);
		}

		/// <summary>
		/// One line per condition: its title and what it compares.
		/// </summary>
		public void PrepareDescription(StringBuilder text)
		{
			foreach (IFilterItem item in _FieldFilters)
			{
				if (text.Length > 0)
					text.Append(Environment.NewLine);
				text.Append(item.Title).Append(" ");
				item.PrepareDescription(text);
			}
		}
	}

	/// <summary>
	/// A filter the user names and keeps among the user filters.
	/// </summary>
	[Serializable]
	public class NamedCustomDBFilter : CustomDBFilter
	{
		private string _Name;

		public NamedCustomDBFilter(FilterItemsSpecs specs, string name) : base(specs)
		{
			_Name = name;
		}

		public NamedCustomDBFilter(NamedCustomDBFilter filter) : base(filter)
		{
			_Name = filter._Name;
		}

		public string Name
		{
			get { return _Name; }
			set { _Name = value; }
		}

		public override string ToString()
		{
			return _Name;
		}
	}
}
