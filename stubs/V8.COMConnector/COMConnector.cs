// Stand-in for the 1C:Enterprise 8 external connection (v8.COMConnector, v81.COMConnector):
// Connect opens a file infobase (see InfoBase.cs) and returns the connection, which serves its
// catalogs (Справочники), enumerations (Перечисления) and a query object; it runs no 1C language.
using System;
using System.Data;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;

namespace V8
{
    [ProgId("v8.COMConnector")]
    public class COMConnector
    {
        private InfoBase infoBase;

        /// <summary>
        /// File="folder" names the infobase; user and password are not checked, a server
        /// infobase (Srvr=) can't be had.
        /// </summary>
        public object Connect(string connectionString)
        {
            Match file = Regex.Match(connectionString ?? string.Empty, "File\\s*=\\s*\"([^\"]*)\"", RegexOptions.IgnoreCase);
            if (!file.Success)
                throw new NotSupportedException("Поддерживаются только файловые информационные базы (File=\"...\")");
            COMConnector connection = (COMConnector)MemberwiseClone();
            connection.infoBase = InfoBase.Open(file.Groups[1].Value);
            return connection;
        }

        public object Справочники
        {
            get
            {
                Catalogs catalogs = NamedMembers.Create<Catalogs>(infoBase.Names(InfoBase.CatalogPrefix));
                catalogs.InfoBase = infoBase;
                return catalogs;
            }
        }

        public object Перечисления
        {
            get
            {
                Enums enums = NamedMembers.Create<Enums>(infoBase.Names(InfoBase.EnumPrefix));
                enums.InfoBase = infoBase;
                return enums;
            }
        }

        public object NewObject(string name)
        {
            if (name == "Запрос") return new Query();
            throw new NotSupportedException("Тип не определен: " + name);
        }
    }

    /// <summary>Справочники: one property per catalog.</summary>
    public class Catalogs : NamedMembers
    {
        internal InfoBase InfoBase;

        protected override object Member(string name)
        {
            return new CatalogManager(InfoBase, InfoBase.Table(InfoBase.CatalogPrefix + name));
        }
    }

    public class CatalogManager
    {
        private readonly InfoBase infoBase;
        private readonly DataTable table;

        internal CatalogManager(InfoBase infoBase, DataTable table)
        {
            this.infoBase = infoBase;
            this.table = table;
        }

        public object Выбрать()
        {
            return Select();
        }

        public object Select()
        {
            return Selection.Create(infoBase, table, -1);
        }
    }

    /// <summary>
    /// A selection of catalog items (Next moves on), or a reference to one item: one property per
    /// column of the catalog.
    /// </summary>
    public class Selection : NamedMembers
    {
        private InfoBase infoBase;
        private DataTable table;
        private int position;

        internal static Selection Create(InfoBase infoBase, DataTable table, int position)
        {
            string[] columns = new string[table.Columns.Count];
            for (int i = 0; i < columns.Length; i++) columns[i] = table.Columns[i].ColumnName;
            Selection selection = Create<Selection>(columns);
            selection.infoBase = infoBase;
            selection.table = table;
            selection.position = position;
            return selection;
        }

        public bool Next()
        {
            if (position < table.Rows.Count) position++;
            return position < table.Rows.Count;
        }

        public bool Следующий()
        {
            return Next();
        }

        protected override object Member(string name)
        {
            DataRow row = position >= 0 && position < table.Rows.Count ? table.Rows[position] : null;
            return infoBase.Value(row, name, (target, index) => target.TableName.StartsWith(InfoBase.EnumPrefix)
                ? (object)new V1CEnterprise.EnumValue(target, index)
                : Create(infoBase, target, index));
        }
    }

    /// <summary>Перечисления: one property per enumeration.</summary>
    public class Enums : NamedMembers
    {
        internal InfoBase InfoBase;

        protected override object Member(string name)
        {
            DataTable table = InfoBase.Table(InfoBase.EnumPrefix + name);
            string[] values = new string[table.Rows.Count];
            for (int i = 0; i < values.Length; i++) values[i] = InfoBase.Text(table.Rows[i], "Имя");
            EnumManager manager = Create<EnumManager>(values);
            manager.Table = table;
            return manager;
        }
    }

    /// <summary>One enumeration: one property per value.</summary>
    public class EnumManager : NamedMembers
    {
        internal DataTable Table;

        protected override object Member(string name)
        {
            return new V1CEnterprise.EnumValue(Table, InfoBase.IndexOf(Table, "Имя", name));
        }
    }

    /// <summary>Запрос: holds its text and parameters; the 1C query language is not run here.</summary>
    public class Query
    {
        private readonly System.Collections.Generic.Dictionary<string, object> parameters =
            new System.Collections.Generic.Dictionary<string, object>();

        public string Text { get; set; }

        public void УстановитьПараметр(string name, object value)
        {
            parameters[name] = value;
        }

        public object Выполнить()
        {
            throw new NotSupportedException("Язык запросов 1С здесь не исполняется");
        }
    }
}

namespace V81
{
    [ProgId("v81.COMConnector")]
    public class COMConnector : V8.COMConnector
    {
    }
}
