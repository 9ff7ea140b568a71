/*
 * Holds the user settings as one DataSet: the constructor adds seven tables, three with their own
 * table classes and four plain ones, each built from a flat list of column names and types. Every
 * table is found by name in Tables, so each accessor property relies on the constructor having
 * added a table under that exact name. Only the column settings table gives typed rows; the other
 * tables' rows are read by column name. GridSettings keeps a private instance of this set per
 * settings group and copies it in Clone.
 */
namespace GALRIRIX.Common.USettings
{
	using System;
	using System.Data;

	/// <summary>
	/// Хранилище пользовательских настроек: колонки гридов (DColumnSettings), наборы настроек
	/// гридов (DGridSettings) и версия программы, записавшей файл (DProductInfo).
	/// Пишется в XML целиком; корень документа — DSSettings в пространстве имен Namespace.
	/// </summary>
	[Serializable]
	public class DSSettings : DataSet
	{
		public DSSettings()
		{
			// The DataSet name and namespace become the root element and namespace of the XML the
			// set writes.
			DataSetName = "DSSettings";
			Namespace = "http://tempuri.org/DSSettings.xsd";
			Tables.Add(new DColumnSettingsDataTable());
			Tables.Add(new DGridSettingsDataTable());
			Tables.Add(new DProductInfoDataTable());
			// Arguments after the table name go in pairs, column name then type; this table gets
			// four string columns.
			Tables.Add(new TypedTable.Plain("DSectionSettings", "grid", typeof(string), "user", typeof(string), "key_grid", typeof(string), "key_filter", typeof(string)));
			Tables.Add(new TypedTable.Plain("DFilterSettings", "key_filter", typeof(string), "grid", typeof(string), "user", typeof(string), "name", typeof(string)));
			Tables.Add(new TypedTable.Plain("DFilterParamSettings", "key_filter", typeof(string), "id", typeof(string), "compareVariant", typeof(int), "value", typeof(string), "value2", typeof(string)));
			Tables.Add(new TypedTable.Plain("DFormSettings", "form", typeof(string), "user", typeof(string), "height", typeof(int), "width", typeof(int), "windowState", typeof(string), "xpos", typeof(int), "ypos", typeof(int)));
		}

		public DataTable DSectionSettings { get { return Tables["DSectionSettings"]; } }
		public DataTable DFilterSettings { get { return Tables["DFilterSettings"]; } }
		public DataTable DFilterParamSettings { get { return Tables["DFilterParamSettings"]; } }
		public DataTable DFormSettings { get { return Tables["DFormSettings"]; } }

		/// <summary>
		/// The cast holds because the constructor adds the typed table under this name; a plain
		/// DataTable with the same name in its place would make it throw InvalidCastException.
		/// </summary>
		public DColumnSettingsDataTable DColumnSettings { get { return (DColumnSettingsDataTable)Tables["DColumnSettings"]; } }
		public DGridSettingsDataTable DGridSettings { get { return (DGridSettingsDataTable)Tables["DGridSettings"]; } }
		public DProductInfoDataTable DProductInfo { get { return (DProductInfoDataTable)Tables["DProductInfo"]; } }

		public abstract class TypedTable : DataTable
		{
			/// <summary>
			/// Even positions must be strings and odd positions types: ("field", typeof(string),
			/// "width", typeof(int)) has length 4, so i takes 0 and 2 and two columns are added. An
			/// odd-length list fails on columns[i + 1] at the last name.
			/// </summary>
			protected TypedTable(string name, params object[] columns) : base(name)
			{
				for (int i = 0; i < columns.Length; i += 2)
					Columns.Add((string)columns[i], (Type)columns[i + 1]);
			}

			/// <summary>
			/// Adds nothing; it only makes the abstract base constructible for tables without their
			/// own row class.
			/// </summary>
			internal class Plain : TypedTable
			{
				public Plain(string name, params object[] columns) : base(name, columns) { }
			}
		}

		public class DColumnSettingsDataTable : TypedTable
		{
			public DColumnSettingsDataTable() : base("DColumnSettings",
				"field", typeof(string), "key_grid", typeof(string), "title", typeof(string),
				"visible", typeof(bool), "visibleIndex", typeof(int), "sortIndex", typeof(int),
				"sortDirection", typeof(string), "groupIndex", typeof(int), "formatSpecifer", typeof(string),
				"aligment", typeof(string), "creadonly", typeof(bool), "width", typeof(int), "minwidth", typeof(int))
			{
			}

			/// <summary>
			/// These two overrides make NewRow and the rows of this table DColumnSettingsRow, which
			/// GridSettings.Columns casts each row to; without them that cast fails.
			/// </summary>
			protected override Type GetRowType() { return typeof(DColumnSettingsRow); }
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new DColumnSettingsRow(builder); }
			public DColumnSettingsRow NewDColumnSettingsRow() { return (DColumnSettingsRow)NewRow(); }
			/// <summary>
			/// The row must come from NewDColumnSettingsRow of this same table, otherwise Rows.Add
			/// throws.
			/// </summary>
			public void AddDColumnSettingsRow(DColumnSettingsRow row) { Rows.Add(row); }
		}

		public class DColumnSettingsRow : DataRow
		{
			internal DColumnSettingsRow(DataRowBuilder builder) : base(builder) { }

			/// <summary>
			/// Getters cast the stored value directly, so a column holding DBNull throws
			/// InvalidCastException; call the matching Is...Null method first. GridSettings.Rename
			/// rewrites key_grid on every row.
			/// </summary>
			public string field { get { return (string)this["field"]; } set { this["field"] = value; } }
			public string key_grid { get { return (string)this["key_grid"]; } set { this["key_grid"] = value; } }
			public string title { get { return (string)this["title"]; } set { this["title"] = value; } }
			public bool visible { get { return (bool)this["visible"]; } set { this["visible"] = value; } }
			public int visibleIndex { get { return (int)this["visibleIndex"]; } set { this["visibleIndex"] = value; } }
			public int sortIndex { get { return (int)this["sortIndex"]; } set { this["sortIndex"] = value; } }
			public string sortDirection { get { return (string)this["sortDirection"]; } set { this["sortDirection"] = value; } }
			public int groupIndex { get { return (int)this["groupIndex"]; } set { this["groupIndex"] = value; } }
			public string formatSpecifer { get { return (string)this["formatSpecifer"]; } set { this["formatSpecifer"] = value; } }
			public string aligment { get { return (string)this["aligment"]; } set { this["aligment"] = value; } }
			public bool creadonly { get { return (bool)this["creadonly"]; } set { this["creadonly"] = value; } }
			public int width { get { return (int)this["width"]; } set { this["width"] = value; } }
			public int minwidth { get { return (int)this["minwidth"]; } set { this["minwidth"] = value; } }

			/// <summary>
			/// field and key_grid have no such check.
			/// </summary>
			public bool IstitleNull() { return IsNull("title"); }
			public bool IsvisibleNull() { return IsNull("visible"); }
			public bool IsvisibleIndexNull() { return IsNull("visibleIndex"); }
			public bool IssortIndexNull() { return IsNull("sortIndex"); }
			public bool IssortDirectionNull() { return IsNull("sortDirection"); }
			public bool IsgroupIndexNull() { return IsNull("groupIndex"); }
			public bool IsformatSpeciferNull() { return IsNull("formatSpecifer"); }
			public bool IsaligmentNull() { return IsNull("aligment"); }
			public bool IscreadonlyNull() { return IsNull("creadonly"); }
			public bool IswidthNull() { return IsNull("width"); }
			public bool IsminwidthNull() { return IsNull("minwidth"); }
		}

		/// <summary>
		/// Rows here stay plain DataRow and are read by column name.
		/// </summary>
		public class DGridSettingsDataTable : TypedTable
		{
			public DGridSettingsDataTable() : base("DGridSettings",
				"key_grid", typeof(string), "grid", typeof(string), "user", typeof(string),
				"name", typeof(string), "isDefault", typeof(bool))
			{
			}
		}

		public class DProductInfoDataTable : TypedTable
		{
			public DProductInfoDataTable() : base("DProductInfo", "name", typeof(string), "version", typeof(string))
			{
			}
		}
	}
}
