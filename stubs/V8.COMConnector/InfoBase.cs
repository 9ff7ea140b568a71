// Stand-in for 1C:Enterprise (a host program that can't be had): an infobase is a folder holding
// infobase.xml, a DataSet file with one table per catalog ("Справочник.Банки": Код, Наименование,
// ЭтоГруппа and attributes) and per enumeration ("Перечисление.ЮрФизЛицо": Имя).
// A cell "Справочник.Банки:044525225" refers to the item with that code, "Перечисление.X:Имя" to an enum value.
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Xml;

namespace V8
{
    internal class InfoBase
    {
        public const string FileName = "infobase.xml";
        public const string CatalogPrefix = "Справочник.";
        public const string EnumPrefix = "Перечисление.";

        public readonly DataSet Data = new DataSet();

        public static InfoBase Open(string folder)
        {
            string file = Path.Combine(folder, FileName);
            if (!File.Exists(file))
                throw new FileNotFoundException("Информационная база не найдена: " + folder, file);
            InfoBase infoBase = new InfoBase();
            infoBase.Data.ReadXml(file);
            return infoBase;
        }

        public DataTable Table(string name)
        {
            DataTable table = Data.Tables[name];
            if (table == null) throw new ArgumentException("В информационной базе нет объекта " + name);
            return table;
        }

        /// <summary>The rows of a table; none when the infobase has no such table.</summary>
        public IEnumerable<DataRow> Rows(string name)
        {
            DataTable table = Data.Tables[name];
            return table == null ? (IEnumerable<DataRow>)new DataRow[0] : table.Rows.Cast<DataRow>();
        }

        /// <summary>The date of a row of the accounting tables (its column Дата, an XML date).</summary>
        public static DateTime Date(DataRow row)
        {
            return XmlConvert.ToDateTime(Text(row, "Дата"), XmlDateTimeSerializationMode.Unspecified).Date;
        }

        /// <summary>Names of the tables of one kind, without the kind prefix.</summary>
        public string[] Names(string prefix)
        {
            return Data.Tables.Cast<DataTable>().Where(t => t.TableName.StartsWith(prefix))
                .Select(t => t.TableName.Substring(prefix.Length)).ToArray();
        }

        public static int IndexOf(DataTable table, string column, string value)
        {
            for (int i = 0; i < table.Rows.Count; i++)
                if (Text(table.Rows[i], column) == value) return i;
            return -1;
        }

        public static string Text(DataRow row, string column)
        {
            if (row == null || !row.Table.Columns.Contains(column) || row.IsNull(column)) return string.Empty;
            return row[column].ToString();
        }

        /// <summary>
        /// The attribute value of a row; references to catalog items and enum values are handed to
        /// makeReference (table, row index, or -1 for an empty reference).
        /// </summary>
        public object Value(DataRow row, string column, Func<DataTable, int, object> makeReference)
        {
            if (row == null) throw new InvalidOperationException("Элемент не выбран");
            if (!row.Table.Columns.Contains(column))
                throw new MissingMemberException(row.Table.TableName, column);
            string text = Text(row, column);
            int colon = text.LastIndexOf(':');
            if (colon > 0 && Data.Tables.Contains(text.Substring(0, colon)))
            {
                DataTable target = Data.Tables[text.Substring(0, colon)];
                string key = text.Substring(colon + 1);
                return makeReference(target, IndexOf(target, target.TableName.StartsWith(EnumPrefix) ? "Имя" : "Код", key));
            }
            return text;
        }
    }
}
