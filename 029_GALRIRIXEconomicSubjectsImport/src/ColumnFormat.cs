/*
 * Describes one import column by the list of cell parsers assigned to it. It builds the label
 * shown for that column and resolves parser ids through the shared predefined registry.
 */
using System;
using System.Collections;
using System.Text;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Import
{
    [Serializable]
    public class ColumnFormat : ColumnFormatBase
    {
        public ColumnFormat()
        {
        }

        public ColumnFormat(string name, ArrayList parsers, bool mandatory)
            : base(name, parsers, mandatory)
        {
        }

        /// <summary>
        /// Joins the parser labels with a comma and a line break. Parsers whose Type is the literal
        /// "Address" add their typeAddress instead of Name. For example, a column holding a name
        /// parser and an address parser yields the name, then ",\r\n", then the address kind. An
        /// "Address" parser that does not implement ITypeAddress makes the cast throw
        /// InvalidCastException.
        /// </summary>
        public override string BuildLineParserNames()
        {
            StringBuilder s = new StringBuilder();
            foreach (ICellParser parser in Parsers)
            {
                if (s.Length != 0)
                    s.Append(",\r\n");
                if (parser.Type == "Address")
                    s.Append(((ITypeAddress)parser).typeAddress);
                else
                    s.Append(parser.Name);
            }
            return s.ToString();
        }

        /// <summary>
        /// Ignores this column's own parsers and asks the Predefined singleton, so every column
        /// resolves ids from the same table.
        /// </summary>
        public override ICellParser FindParserById(char id)
        {
            return Predefined.Instance.FindParserById(id);
        }
    }
}
