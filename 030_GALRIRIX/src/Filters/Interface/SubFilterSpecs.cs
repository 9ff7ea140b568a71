/*
 * Wraps filters so that they apply to a joined subquery instead of the main table.
 * SubFilterItemsSpecs holds a subfilter's name, FROM fragments and inner filter specs. Each
 * SubFilter constructor registers the new object with its parent specs through AddSubFilter. Wrap
 * later turns an inner IFilterItem into a SubFilterItem tied to the parent's table. SubFilterItem
 * passes description and parameter work straight to the wrapped item, forces its own table number
 * into WHERE generation, and can be nested, with titles, ids and FROM fragments built outer to
 * inner.
 */
using System;
using System.Collections;
using System.Runtime.Serialization;
using System.Text;
using GALRIRIX.Common;
using GALRIRIX.Common.DataMap;
using GALRIRIX.Filters.Controls;
using GALRIRIX.Filters.Common;
using System.Windows.Forms;

namespace GALRIRIX.Filters.Interface
{
		[Serializable]
		public class SubFilterItemsSpecs
		{
				/// <summary>
				/// FROM fragments that this subfilter contributes to the query.
				/// </summary>
				internal string[] _FromPart;
				public string[] FromPart
				{
						get { return _FromPart; }
				}
				internal string _SubfilterName;
				public string SubfilterName
				{
						get { return _SubfilterName; }
				}
				internal SubFilterItemsSpecs _Parent;
				internal FilterItemsSpecs _Filters;
				public FilterItemsSpecs Filters
				{
						get { return _Filters; }
				}
				internal SubFilterItemsSpecs(string _SubfilterName, string[] _FromPart, FilterItemsSpecs _filters)
				{
						this._SubfilterName = _SubfilterName;
						this._FromPart = _FromPart;
						this._Filters = _filters;
				}
		}
		[Serializable]
		public class SubFilter : SubFilterItemsSpecs, GALRIRIX.Common.IWrapper
		{
				/// <summary>
				/// This field hides the inherited _Parent of type SubFilterItemsSpecs; code in
				/// SubFilter reads this FilterItemsSpecs one.
				/// </summary>
				protected FilterItemsSpecs _Parent;
				/// <summary>
				/// -1 unless the seven-argument constructor supplies a number; the value is handed
				/// to every wrapped item.
				/// </summary>
				protected int real_table_number = -1;
				internal SubFilter _next;
				public SubFilter(FilterItemsSpecs parent, FilterItemsSpecs filters, string SubfilterName, string FromPart)
						: base(SubfilterName, new string[] { FromPart }, filters)
				{
						_Parent = parent;
						// Creating the object registers it with the parent, so each construction
						// adds one more subfilter there.
						parent.AddSubFilter(this);
						real_table_number = -1;
				}
				public SubFilter(FilterItemsSpecs parent, FilterItemsSpecs filters, string SubfilterName, string FromPart1, string FromPart2)
						: base(SubfilterName, new string[] { FromPart1, FromPart2 }, filters)
				{
						_Parent = parent;
						parent.AddSubFilter(this);
						real_table_number = -1;
				}
				public SubFilter(FilterItemsSpecs parent, FilterItemsSpecs filters, string SubfilterName, string FromPart1, string FromPart2, string FromPart3)
						: base(SubfilterName, new string[] { FromPart1, FromPart2, FromPart3 }, filters)
				{
						_Parent = parent;
						parent.AddSubFilter(this);
						real_table_number = -1;
				}
				public SubFilter(FilterItemsSpecs parent, FilterItemsSpecs filters, string SubfilterName, string FromPart1, string FromPart2, string FromPart3, int real_table_number)
						: base(SubfilterName, new string[] { FromPart1, FromPart2, FromPart3 }, filters)
				{
						_Parent = parent;
						parent.AddSubFilter(this);
						this.real_table_number = real_table_number;
				}

				public SubFilter(FilterItemsSpecs parent, FilterItemsSpecs filters, string SubfilterName, string[] FromParts)
						: base(SubfilterName, FromParts, filters)
				{
						_Parent = parent;
						parent.AddSubFilter(this);
						real_table_number = -1;
				}
				/// <summary>
				/// Goes through the virtual WrapSubFilter so a subclass can change the wrapper. o
				/// must be an IFilterItem.
				/// </summary>
				public object Wrap(object o)
				{
						return WrapSubFilter(o);
				}

				protected virtual object WrapSubFilter(object o)
				{
						// The wrapper is bound to the parent's table, which is what it later
						// reports as a mandatory table.
						return new SubFilterItem(_Parent.Table, (IFilterItem)o, this.FromPart, SubfilterName, real_table_number);
				}
		}
		[Serializable]
		public class SubFilterItem : CustomFilterItem, ISubFilterItem
		{
				protected ITableD _OriginalTable;
				protected IFilterItem _Original;
				protected string _SubFilterTitle;
				protected string[] _FromPart;
				protected int real_table_number = -1;
				public SubFilterItem(ITableD _OriginalTable, IFilterItem _Original, string[] _FromPart, string _SubFilterTitle, int real_table_number)
				{
						this._Original = _Original;
						this._FromPart = _FromPart;
						this._SubFilterTitle = _SubFilterTitle;
						this._OriginalTable = _OriginalTable;
						this.real_table_number = real_table_number;
				}
				public override string id
				{
						// For example, subfilter title "Orders" and inner id "Amount" give
						// "Orders/Amount"; nesting adds one prefix per level.
						get { return _SubFilterTitle + "/" + _Original.id; }
				}
				public override void PrepareDescription(StringBuilder text)
				{
						_Original.PrepareDescription(text);
				}

				public override void PrepareWhereCondition(int number, StringBuilder text, ITableD table, int table_number)
				{
						// The caller's table and table number are ignored: the inner item gets a
						// null table and this wrapper's real_table_number.
						_Original.PrepareWhereCondition(number, text, null, this.real_table_number);
				}

				public override void PrepareParameters(int number, ArrayList parameters)
				{
						_Original.PrepareParameters(number, parameters);
				}
				public override void PrepareParameters(int number, Hashtable parameters)
				{
						_Original.PrepareParameters(number, parameters);
				}

				#region ICloneable Members

				public override object Clone()
				{
						// Clones the wrapped item as well, so the copy's inner state is separate;
						// the FROM array is shared.
						SubFilterItem t = new SubFilterItem(_OriginalTable, (IFilterItem)this._Original.Clone(), _FromPart, _SubFilterTitle, real_table_number);
						t.IsFilled = this.IsFilled;
						return t;
				}

				#endregion

				#region ISubFilterItem Members

				/// <summary>
				/// Adds this level's fragments first and then recurses, so outer fragments come
				/// before inner ones; i is passed through unchanged.
				/// </summary>
				public void GetFromParts(ArrayList parts, int i)
				{
						foreach (string s in _FromPart)
						{
								parts.Add(s);
						}
						if (_Original is ISubFilterItem)
						{
								((ISubFilterItem)_Original).GetFromParts(parts, i);
						}
				}

				public IFilterItem Original
				{
						get
						{
								// Unwraps nested SubFilterItem layers down to the innermost
								// filter, while OriginalBase returns only the direct child.
								SubFilterItem t = _Original as SubFilterItem;
								if (t != null)
										return t.Original;
								else
										return _Original;
						}
				}
				public IFilterItem OriginalBase
				{
						get
						{
								return _Original;
						}
				}
				#endregion

				public override FilterItemSpec Specification
				{
						get { return _Original.Specification; }
				}


				public override string Title
				{
						get
						{
								// An empty subfilter title leaves the inner title without a "/"
								// prefix.
								if (_SubFilterTitle.Length != 0)
										return _SubFilterTitle + "/" + _Original.Title;
								else
										return _Original.Title;
						}
						set
						{ }
				}

				public override void GetMandatoryTables(Hashtable TableNames)
				{
						// Checked first because Hashtable.Add throws on a duplicate key when
						// several filters need the same table.
						string t = _OriginalTable.Name;
						if (!TableNames.ContainsKey(t))
								TableNames.Add(t, t);
				}

				public override void GetObjectData(SerializationInfo info, StreamingContext context)
				{
						base.GetObjectData(info, context);
						info.AddValue("_OriginalTable", this._OriginalTable);
						info.AddValue("_Original", this._Original);
						info.AddValue("_SubFilterTitle", this._SubFilterTitle);
						info.AddValue("_FromPart", this._FromPart);
						info.AddValue("real_table_number", this.real_table_number);
				}

				protected SubFilterItem(SerializationInfo info, StreamingContext context)
						: base(info, context)
				{
						this._OriginalTable = (ITableD)info.GetValue("_OriginalTable", typeof(ITableD));
						this._Original = (IFilterItem)info.GetValue("_Original", typeof(IFilterItem));
						this._SubFilterTitle = info.GetString("_SubFilterTitle");
						this._FromPart = (string[])info.GetValue("_FromPart", typeof(string[]));
						// Read back with a cast from GetValue under the same key used in
						// GetObjectData.
						this.real_table_number = (int)info.GetValue("real_table_number", typeof(int));
				}
		}
}
