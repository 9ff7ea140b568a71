namespace GALRIRIX.Common.USettings
{
	using System;
	using System.Collections;
	using System.Data;
	using System.IO;
	using System.Linq;
	using System.Xml;

	/// <summary>
	/// Файл пользовательских настроек гридов. Наборы настроек отдаются копиями: изменения
	/// попадают в файл только через SafeAddGridSettings и Save.
	/// </summary>
	public class UserSettings
	{
		private static UserSettings _instance;

		public static UserSettings Instance
		{
			get
			{
				if (_instance == null)
					_instance = new UserSettings(Path.Combine(Path.Combine(
						Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
						System.Windows.Forms.Application.ProductName), "UserSettings.xml"));
				return _instance;
			}
		}

		private DSSettings _ds;
		private string _fullPath;

		public UserSettings(string fullPath)
		{
			_fullPath = fullPath;
			Reload();
		}

		public string FullPath
		{
			get { return _fullPath; }
		}

		public void Reload()
		{
			_ds = new DSSettings();
			if (File.Exists(_fullPath))
				_ds.ReadXml(_fullPath);
		}

		/// <summary>
		/// The root element comes first, with no XML declaration before it: the settings updates
		/// of new releases take the document's first node as the root.
		/// </summary>
		public void Save()
		{
			Directory.CreateDirectory(Path.GetDirectoryName(_fullPath));
			XmlWriterSettings settings = new XmlWriterSettings();
			settings.OmitXmlDeclaration = true;
			settings.Indent = true;
			using (XmlWriter writer = XmlWriter.Create(_fullPath, settings))
				_ds.WriteXml(writer);
		}

		/// <summary>
		/// Копия набора настроек; null, если его нет.
		/// </summary>
		public GridSettings GetGridSettings(string grid, string user, string name)
		{
			DataRow row = FindGridRow(GridSettings.MakeKey(grid, user ?? "", name ?? ""));
			return row == null ? null : ToGridSettings(row);
		}

		/// <summary>
		/// Наборы настроек пользователя для грида; withoutDefault оставляет только его
		/// собственные виды.
		/// </summary>
		public IList GetUserGridSettings(string grid, string user, bool withoutDefault)
		{
			ArrayList res = new ArrayList();
			foreach (DataRow row in _ds.DGridSettings.Rows)
				if ((string)row["grid"] == grid && (string)row["user"] == (user ?? "") && !(withoutDefault && (bool)row["isDefault"]))
					res.Add(ToGridSettings(row));
			return res;
		}

		/// <summary>
		/// Имена собственных видов пользователя для грида.
		/// </summary>
		public IList GetUserGridSettingsNames(string grid, string user)
		{
			ArrayList names = new ArrayList();
			foreach (GridSettings setting in GetUserGridSettings(grid, user, true))
				names.Add(setting.Name);
			return names;
		}

		public IList GetAllGridSettings()
		{
			ArrayList res = new ArrayList();
			foreach (DataRow row in _ds.DGridSettings.Rows)
				res.Add(ToGridSettings(row));
			return res;
		}

		/// <summary>
		/// Кладет набор в хранилище, заменяя набор с тем же ключом.
		/// </summary>
		public void SafeAddGridSettings(GridSettings setting)
		{
			DeleteGridSettings(setting.Key);
			_ds.DGridSettings.Rows.Add(setting.Key, setting.Grid, setting.User, setting.Name, setting.IsDefault);
			foreach (DataRow row in setting._ds.DColumnSettings.Rows)
				_ds.DColumnSettings.ImportRow(row);
		}

		public void DeleteGridSettings(string key)
		{
			DataRow row = FindGridRow(key);
			if (row != null)
				_ds.DGridSettings.Rows.Remove(row);
			foreach (DataRow column in _ds.DColumnSettings.Rows.Cast<DataRow>().Where(r => (string)r["key_grid"] == key).ToArray())
				_ds.DColumnSettings.Rows.Remove(column);
		}

		/// <summary>
		/// Удаляет сохраненные разделы гридов (наборы настроек и их колонки); сведения о
		/// программе остаются.
		/// </summary>
		public void ClearSectionSettings()
		{
			_ds.DColumnSettings.Rows.Clear();
			_ds.DGridSettings.Rows.Clear();
		}

		/// <summary>
		/// Программа и версия, записавшие файл; null для файла без этих сведений.
		/// </summary>
		public ProductInfoSetting GetProductInfo()
		{
			if (_ds.DProductInfo.Rows.Count == 0)
				return null;
			DataRow row = _ds.DProductInfo.Rows[0];
			return new ProductInfoSetting((string)row["name"], (string)row["version"]);
		}

		public void AddProductInfo(ProductInfoSetting product)
		{
			_ds.DProductInfo.Rows.Clear();
			_ds.DProductInfo.Rows.Add(product.Name, product.Version.ToString());
		}

		private DataRow FindGridRow(string key)
		{
			return _ds.DGridSettings.Rows.Cast<DataRow>().FirstOrDefault(r => (string)r["key_grid"] == key);
		}

		private GridSettings ToGridSettings(DataRow row)
		{
			GridSettings setting = new GridSettings((string)row["grid"], (string)row["user"], (string)row["name"], (bool)row["isDefault"]);
			foreach (DataRow column in _ds.DColumnSettings.Rows)
				if ((string)column["key_grid"] == setting.Key)
					setting._ds.DColumnSettings.ImportRow(column);
			return setting;
		}
	}

	/// <summary>
	/// Программа и ее версия.
	/// </summary>
	public class ProductInfoSetting
	{
		public readonly string Name;
		public readonly Version Version;

		public ProductInfoSetting(string name, Version version)
		{
			Name = name;
			Version = version;
		}

		public ProductInfoSetting(string name, string version) : this(name, new Version(version))
		{
		}
	}
}
