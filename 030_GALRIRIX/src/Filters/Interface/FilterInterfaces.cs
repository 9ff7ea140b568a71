/*
 * Contracts for filter conditions and their editors. An IFilterItem renders itself as a readable
 * description, as a SQL WHERE fragment tied to a table and as numbered parameters, and it reports
 * which tables it needs. Editors raise FilterChanged, and the typed interfaces carry the
 * comparison variant and operands for string, date and custom-field filters.
 */
using System;
using System.Runtime.Serialization;
using GALRIRIX.Common.DataMap;
using System.Collections;
using System.Text;

namespace GALRIRIX.Filters.Interface
{
    #region system standard filter item elements interfaces
    public interface ISubFilterItem
    {
        void GetFromParts(ArrayList parts, int i);
    }

    ///<summary>
    ///Instances of classes with this interface can itself be used as a <tt>type</tt>
    ///in SQL queries.
    ///</summary>
    public interface CloneableSQLType : ICloneable
	{
		/// <summary>
		/// Returns the object to hand to SQL as data, instead of the instance itself.
		/// </summary>
		object PrepareSQLData();
	}
    #endregion
    #region common specificators interfaces
    public interface ILookupSpec : ISerializable
    {
        object GetMemberToShowInList(object o);
        object GetMemberToSelect(object o);
        System.Collections.IList PrepareListForCombo(object home);
    }
    #endregion
    #region custom field filter interfaces
    public interface ICustomFieldFilter
    {
        GALRIRIX.Filters.Common.CompareStringVariants CompareStringVariant { get; set; }
        string ValueToCompareWith { get; set; }
        CloneableSQLType CustomFieldId { get; set; }
        string Title { get; set; }
    }
    #endregion
    #region General Filter Interfaces

    public interface IFilterItem : ICloneable, ISerializable
    {
        FilterItemSpec Specification { get; }
        void PrepareDescription(StringBuilder text);
        void PrepareWhereCondition(int parameter_number, StringBuilder text, ITableD table, int table_number);
        /// <summary>
        /// The two overloads collect the item's parameters either positionally in an ArrayList or
        /// keyed in a Hashtable.
        /// </summary>
        void PrepareParameters(int number, System.Collections.ArrayList parameters);
        void PrepareParameters(int number, System.Collections.Hashtable parameters);
        string Title { get; set;}
        void GetMandatoryTables(System.Collections.Hashtable TableNames);
        string id { get; }
    }

    /// <summary>
    /// The flag tells subscribers whether the edited filter changed.
    /// </summary>
    public delegate void OnModify(bool changed);

    public interface IFieldValueEditor
    {
        event OnModify FilterChanged;
        IFilterItem FilterItem { get; set; }
        FilterItemSpec FilterItemSpec { get; set; }
        int ControlHeight { get; }
    }

    public interface IStringFilter
    {
        GALRIRIX.Filters.Common.CompareStringVariants CompareStringVariant { get; set; }
        string ValueToCompareWith { get; set; }
    }

    public interface IDateTimeFilter
    {
        GALRIRIX.Filters.Common.CompareDateVariants CompareDateVariant { get; set; }
        DateTime Date1 { get; set; }
        DateTime Date2 { get; set; }
        /// <summary>
        /// The IsCurrent flags pair with Date1 and Date2. Date2 matters only for
        /// CompareDateVariants.Interval, the one variant that has a second bound.
        /// </summary>
        bool Date1IsCurrent { get; set; }
        bool Date2IsCurrent { get; set; }
    }
    #endregion
}
