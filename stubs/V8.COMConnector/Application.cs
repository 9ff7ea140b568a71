// Stand-in for 1C:Enterprise 7.7 automation (v1centerprise.application): Initialize opens the
// infobase folder named by /d, or else by the setting V1CENTERPRISE_INFOBASE in the environment
// (see InfoBase.cs); CreateObject makes catalogs, enumerations, accounting totals and operations; it runs
// no 1C language.
using System;
using System.Data;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using V8;

namespace V1CEnterprise
{
    [ProgId("v1centerprise.application")]
    public class Application
    {
        private InfoBase infoBase;

        /// <summary>Handed back to Initialize as its first argument.</summary>
        public object RMTrade
        {
            get { return this; }
        }

        /// <summary>The infobase folder opened when the command line names none.</summary>
        public const string DefaultFolderSetting = "V1CENTERPRISE_INFOBASE";

        /// <summary>
        /// /d"folder" (or /dfolder) names the infobase, else the setting DefaultFolderSetting does;
        /// /n, /p and /m are not checked here.
        /// </summary>
        public bool Initialize(object rmTrade, string commandLine, string splash)
        {
            Match folder = Regex.Match(commandLine ?? string.Empty, "/d(?:\"([^\"]*)\"|(\\S+))", RegexOptions.IgnoreCase);
            string path = folder.Success
                ? (folder.Groups[1].Success ? folder.Groups[1].Value : folder.Groups[2].Value)
                : Environment.GetEnvironmentVariable(DefaultFolderSetting);
            if (string.IsNullOrEmpty(path))
                throw new ArgumentException("Не указан каталог информационной базы (/d или " + DefaultFolderSetting + ")");
            infoBase = InfoBase.Open(path);
            return true;
        }

        public object CreateObject(string name)
        {
            if (name.StartsWith(InfoBase.CatalogPrefix)) return new Catalog(infoBase, infoBase.Table(name), -1);
            if (name.StartsWith(InfoBase.EnumPrefix)) return new EnumValue(infoBase.Table(name), -1);
            if (name == "BookkeepingTotals") return new BookkeepingTotals(infoBase);
            if (name == "Operation") return new Operation(infoBase);
            throw new NotSupportedException("Тип не определен: " + name);
        }

        public object EvalExpr(string expression)
        {
            if (expression == "EndOfCalculatedPeriodBT()") return BookkeepingTotals.EndOfCalculatedPeriod(infoBase);
            throw new NotSupportedException("Язык 1С здесь не исполняется: " + expression);
        }

        public object Enum(string name)
        {
            return new EnumValue(infoBase.Table(InfoBase.EnumPrefix + name), -1);
        }
    }

    /// <summary>
    /// Справочник: a cursor over the catalog's items in file order (the stand-in keeps no
    /// hierarchy, so every item is selected), or a reference to one item.
    /// </summary>
    public class Catalog
    {
        private readonly InfoBase infoBase;
        private readonly DataTable table;
        private int position;

        internal Catalog(InfoBase infoBase, DataTable table, int position)
        {
            this.infoBase = infoBase;
            this.table = table;
            this.position = position;
        }

        private DataRow Current
        {
            get { return position >= 0 && position < table.Rows.Count ? table.Rows[position] : null; }
        }

        public string Code
        {
            get { return InfoBase.Text(Current, "Код"); }
        }

        public string Description
        {
            get { return InfoBase.Text(Current, "Наименование"); }
        }

        public double SelectItems(double flag)
        {
            position = -1;
            return table.Rows.Count > 0 ? 1.0 : 0.0;
        }

        public double GetItem(double flag)
        {
            if (position < table.Rows.Count) position++;
            return Current != null ? 1.0 : 0.0;
        }

        public double IsGroup()
        {
            string group = InfoBase.Text(Current, "ЭтоГруппа");
            return group == "1" || string.Equals(group, "true", StringComparison.OrdinalIgnoreCase) ? 1.0 : 0.0;
        }

        public double FindByCode(string code, int flag)
        {
            position = InfoBase.IndexOf(table, "Код", code);
            return Current != null ? 1.0 : 0.0;
        }

        public object GetAttrib(string name)
        {
            return infoBase.Value(Current, name, (target, index) => target.TableName.StartsWith(InfoBase.EnumPrefix)
                ? (object)new EnumValue(target, index)
                : new Catalog(infoBase, target, index));
        }

        public double Selected()
        {
            return Current != null ? 1.0 : 0.0;
        }
    }

    /// <summary>
    /// Перечисление (position -1) or one of its values; a value's Number is its position in the
    /// enumeration, counted from 0.
    /// </summary>
    public class EnumValue
    {
        private readonly DataTable table;
        private readonly int position;

        internal EnumValue(DataTable table, int position)
        {
            this.table = table;
            this.position = position;
        }

        public object GetAttrib(string name)
        {
            return new EnumValue(table, InfoBase.IndexOf(table, "Имя", name));
        }

        public double Count()
        {
            return table.Rows.Count;
        }

        public object ValueByIndex(int index)
        {
            return new EnumValue(table, index < table.Rows.Count ? index : -1);
        }

        public string Kind()
        {
            return table.TableName.Substring(InfoBase.EnumPrefix.Length);
        }

        public double Number()
        {
            return position;
        }

        public string Identifier()
        {
            return position >= 0 ? InfoBase.Text(table.Rows[position], "Имя") : string.Empty;
        }

        public double Selected()
        {
            return position >= 0 ? 1.0 : 0.0;
        }

        public override string ToString()
        {
            return Identifier();
        }
    }
}
