/*
 * Supports custom fields: CustomFieldFormatBase is a cell parser whose name is set per column, and
 * CustomField is the name–value pair stored on an item.
 */
using System;

namespace GALRIRIX.Economic.Import
{
    public class OutTypeBase
    {
        public const string CustomField = "CustomField";
    }

    /// <summary>
    /// Every instance reports Id 'G' and type OutTypeBase.CustomField, so one TableParsers hash can
    /// hold only one of them; Name is writable so ColumnFormatBase can restore it.
    /// </summary>
    public abstract class CustomFieldFormatBase : ICellParser
    {
        public string _name = "Пользовательское поле";
        public string Name { 
            get { return _name; }
            set { _name = value; }
        }
        public string Type { get { return OutTypeBase.CustomField; } }
        public char Id { get { return 'G'; } }

        public CustomFieldFormatBase() { }

        public CustomFieldFormatBase(string name)
        {
            _name = name;
        }

        public abstract void ParseToItem(string txt, IEconomicItem em);
    }

    public class CustomField : ICustomField
    {
        private string _name;
        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }
        private string _value;
        public string Value
        {
            get { return _value; }
            set { _value = value; }
        }

        public CustomField(string Name, string Value)
        {
            this.Name = Name;
            this.Value = Value;
        }

        public CustomField(string Name) : this(Name, string.Empty) { }

        /// <summary>
        /// Both shorter constructors chain down to empty strings rather than null.
        /// </summary>
        public CustomField() : this(string.Empty) { }
    }
}
