/*
 * Defines cell parsers that turn one text cell into a value on an economic item. The typed
 * subclasses call ApplyValue only when parsing succeeds, so a bad or empty cell leaves the item
 * unchanged. DoubleParser accepts a comma or a dot as the decimal separator and spaces as
 * grouping.
 */
using System;
using System.IO.IsolatedStorage;
using System.Globalization;
using System.Text.RegularExpressions;

namespace GALRIRIX.Economic.Import
{
    public abstract class CellParser : ICellParser
    {
        private char _id;
        public char Id { get { return _id; } }
        private string _name;
        public string Name { get { return _name; } set { } }

        private string _type;
        public string Type { get { return _type; } }

        public abstract void ParseToItem(string txt, IEconomicItem em);

        public CellParser(char id, string name, string type)
        {
            _id = id;
            _name = name;
            _type = type;
        }
    }

    public abstract class TextParser : CellParser
    {
        public TextParser(char id, string name, string type) : base(id , name , type) { }
        /// <summary>
        /// By default the text goes into the item's note (the note columns use it as it is).
        /// </summary>
        protected virtual void ApplyValue(string txt, IEconomicItem em) { ((INoteable)em).Note = txt; }
        /// <summary>
        /// A null cell is skipped, but an empty string is still applied; the default ApplyValue
        /// casts the item to INoteable and throws InvalidCastException if the item does not
        /// implement it.
        /// </summary>
        public override void ParseToItem(string txt, IEconomicItem em)
        {
            if (txt != null) ApplyValue(txt, em);
        }
    }
    public abstract class IntParser : CellParser
    {
        public IntParser(char id, string name, string type) : base(id, name, type) { }
        protected abstract void ApplyValue(int value, IEconomicItem em);
        public override void ParseToItem(string txt, IEconomicItem em)
        {
            int Value;
            // Uses the current culture and the default integer style, so "1 000" or "12.0" fail
            // and nothing is applied.
            if (!String.IsNullOrEmpty(txt) && int.TryParse(txt , out Value)) ApplyValue(Value, em);
        }
    }
    public abstract class DoubleParser : CellParser
    {
        public DoubleParser(char id, string name, string type) : base(id, name, type) { }
        protected abstract void ApplyValue(double value, IEconomicItem em);
        public override void ParseToItem(string txt, IEconomicItem em)
        {
            double Value;
            if (TryParse(txt, out Value)) ApplyValue(Value, em);
        }
        /// <summary>
        /// Returns false with result 0 for null or empty input; otherwise it tries three decimal
        /// separators in turn and keeps the first success.
        /// </summary>
        public bool TryParse(string s, out double result)
        {
            result = 0;
            if (String.IsNullOrEmpty(s)) return false;

            System.Globalization.NumberStyles style = NumberStyles.Any;

            s = Regex.Replace(s, @"\s", " ");	// унифицируем все пробелы в один тип

            // \s above also matches non-breaking spaces, so "1 234,5" parses here to 1234.5;
            // "1234.5" fails here because "." is neither the decimal nor the group separator, then
            // succeeds on the next line.
            if (double.TryParse(s, style, GetCulture(","), out result)) return true;
            if (double.TryParse(s, style, GetCulture("."), out result)) return true;
            if (double.TryParse(s, style, GetCulture("="), out result)) return true;

            return false;
        }
        protected CultureInfo GetCulture(string number_separator)
        {
            // Clone gives a writable copy, so CurrentCulture itself is never changed; other
            // settings such as the negative sign still come from it.
            CultureInfo culture = 
                (CultureInfo)CultureInfo.CurrentCulture.Clone();
            culture.NumberFormat.CurrencyDecimalSeparator = number_separator;
            culture.NumberFormat.NumberDecimalSeparator = number_separator;
            culture.NumberFormat.PercentDecimalSeparator = number_separator;
            culture.NumberFormat.CurrencyGroupSeparator = " "; // группирующий разделитель (им нам будет служить символ 160)
            culture.NumberFormat.NumberGroupSeparator = " ";
            culture.NumberFormat.PercentGroupSeparator = " ";
            return culture;
        }
    }
    public abstract class DateParser : CellParser
    {
        public DateParser(char id, string name, string type) : base(id, name, type) { }
        protected abstract void ApplyValue(DateTime value, IEconomicItem em);
        public override void ParseToItem(string txt, IEconomicItem em)
        {
            DateTime value;
            // A null cell passes this check, but DateTime.TryParse returns false for it; parsing
            // follows the current culture.
            if (txt != "" && DateTime.TryParse(txt, out value)) ApplyValue(value, em);
        }
    }
}
