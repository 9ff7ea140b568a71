/*
 * Describes a table column for comparison: its name, a type title, and whether it belongs to the
 * primary key. ColumnSync treats two columns as equal only when their names match, and hashes by
 * name to stay consistent with that. ColumnTypeSync maps a .NET type to a type title, and for text
 * columns it adds a length capped at MAXLENGT. It also sets IsHash when the text length is
 * unlimited or reaches the cap.
 */
using System;
using System.Data;
using System.Linq;

namespace GALRIRIX.SyncData
{
    public class ColumnSync
    {
        /// <summary>
        /// Название столбца
        /// </summary>
        public string Name { get; protected set; }

        /// <summary>
        /// Тип данных и его размерность
        /// </summary>
        public ColumnTypeSync Type { get; protected set; }

        /// <summary>
        /// Флаг того, что этот столбец входит в первичный ключ таблицы
        /// </summary>
        public bool IsKey { get; protected set; }

        //-----------------------

        public ColumnSync(DataColumn column)
        {
            Name = column.ColumnName;
            Type = new ColumnTypeSync(column.DataType, column.MaxLength);
            // A column counts as a key only if its own DataTable lists it in PrimaryKey.
            IsKey = column.Table.PrimaryKey.Contains(column);
        }

        public override string ToString()
        {
            return string.Format("Column: {0}", Name);
        }
        public override bool Equals(object obj)
        {
            ColumnSync other = obj as ColumnSync;
            if (other == null) return false;

            // Type and key flag are ignored, so two same-named columns of different types compare
            // as equal.
            return (Name == other.Name);
        }
        public override int GetHashCode()
        {
            return Name.GetHashCode();
        }

        //-----------------------
    }

    public class ColumnTypeSync
    {
        /// <summary>
        /// Cap on the length shown in a text type title; longer or unlimited text columns get
        /// IsHash.
        /// </summary>
        public const int MAXLENGT = 32;

        public Type Type { get; protected set; }

        public string Title { get; protected set; }

        public bool IsHash { get; protected set; }

        //-----------------------

        public ColumnTypeSync(Type type) : this(type, MAXLENGT + 1)
        {
        }
        public ColumnTypeSync(Type type, int max_length)
        {
            Type = type;

            string title = GetTitle(type);
            if (title.Contains("Text"))
            {
                // Examples: a length of 10 gives "Text(10)" and IsHash false; 255 gives "Text(32)"
                // and IsHash true; -1 gives "Text(32)" and IsHash true; 0 gives "Text(32)" but
                // IsHash false.
                title += String.Format("({0})",max_length <= 0 ?  MAXLENGT : Math.Min(max_length,MAXLENGT));
                IsHash = (max_length == -1) || (max_length >= MAXLENGT);
            }

            Title = title;
        }

        //-----------------------
        #region MyRegion

        public static string GetTitle(Type type, int max_length)
        {
            string title = GetTitle(type);
            // Unlike the constructor, this does not cap the length: 255 gives "Text(255)", and -1
            // leaves plain "Text".
            if ((title.Contains("Text")) && (max_length >= 0))
            {
                title = title + "(" + max_length + ")";
            }
            return title;
        }

        public static string GetTitle(Type type)
        {
            // int and long share the title "Long", so they compare as the same type by title.
            if (type == typeof(long) || type == typeof(int)) return "Long";
            if (type == typeof(bool)) return "Bit";
            if (type == typeof(DateTime)) return "DateTime";
            if (type == typeof(decimal)) return "Currency";
            if (type == typeof(double)) return "Double";
            if (type == typeof(short)) return "SmallInt";
            if (type == typeof(byte)) return "Byte";
            if (type == typeof(float)) return "Single";
            if (type == typeof(Guid)) return "Uniqueidentifier";

            // Any type not listed, including string, falls back to "Text".
            return "Text";
        }


        #endregion
    }
}
