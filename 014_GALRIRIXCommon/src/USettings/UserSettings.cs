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
	/// попадают в файл только через SafeAddGridSettings и Save (наборы из NewGridSettings
	/// кладутся в хранилище заново при ближайшем Save). Настройки разделов, фильтров и форм
	/// правятся в хранилище сразу.
	/// </summary>
	public class UserSettings
	{
		private static UserSettings _instance;

		/// <summary>
		/// The folder of the settings file; the program sets it before the first use of Instance.
		/// </summary>
		public static string DefPath = Path.Combine(
			Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
			System.Windows.Forms.Application.ProductName);

		/// <summary>
		/// The logins of the database's users, whose grid settings the file keeps.
		/// </summary>
		public static ArrayList DefUsers = new ArrayList();

		public static UserSettings Instance
		{
			get
			{
				if (_instance == null)
					_instance = new UserSettings(Path.Combine(DefPath, "UserSettings.xml"));
				return _instance;
			}
		}

		private DSSettings _ds;
		private string _fullPath;
		private readonly ArrayList _newGridSettings = new ArrayList();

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
			foreach (GridSettings setting in _newGridSettings)
				SafeAddGridSettings(setting);
			_newGridSettings.Clear();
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

		public GridSettings GetGridSettings(string key)
		{
			DataRow row = FindGridRow(key);
			return row == null ? null : ToGridSettings(row);
		}

		/// <summary>
		/// Новый набор настроек в хранилище; его правки попадут в файл при Save.
		/// </summary>
		public GridSettings NewGridSettings(string grid, string user, string name, bool isDefault)
		{
			GridSettings setting = new GridSettings(grid, user, name, isDefault);
			SafeAddGridSettings(setting);
			_newGridSettings.Add(setting);
			return setting;
		}

		/// <summary>
		/// Настройки раздела пользователя; если их нет, заводятся пустые.
		/// </summary>
		public SectionSettings GetSafeSectionSettings(string grid, string user)
		{
			user = user ?? "";
			DataRow row = _ds.DSectionSettings.Rows.Cast<DataRow>().FirstOrDefault(r => (string)r["grid"] == grid && (string)r["user"] == user)
				?? _ds.DSectionSettings.Rows.Add(grid, user);
			return new SectionSettings(this, row);
		}

		/// <summary>
		/// Фильтр раздела с этим именем; если его нет, заводится без параметров.
		/// </summary>
		public FilterSettings GetSafeFilterSettings(string grid, string name, string user)
		{
			string key = GridSettings.MakeKey(grid, user ?? "", name);
			return FindFilterSettings(key) ?? new FilterSettings(_ds, _ds.DFilterSettings.Rows.Add(key, grid, user ?? "", name));
		}

		internal FilterSettings FindFilterSettings(string key)
		{
			DataRow row = _ds.DFilterSettings.Rows.Cast<DataRow>().FirstOrDefault(r => (string)r["key_filter"] == key);
			return row == null ? null : new FilterSettings(_ds, row);
		}

		/// <summary>
		/// Удаляет фильтр и его параметры.
		/// </summary>
		public void DeleteFilterSettings(string key)
		{
			FilterSettings filter = FindFilterSettings(key);
			if (filter == null) return;
			filter.ClearParams();
			_ds.DFilterSettings.Rows.Remove(_ds.DFilterSettings.Rows.Cast<DataRow>().First(r => (string)r["key_filter"] == key));
		}

		/// <summary>
		/// Размер и положение окна формы; если их нет, заводятся пустые.
		/// </summary>
		public FormSettings GetFormSettings(string form, string user)
		{
			user = user ?? "";
			DataRow row = _ds.DFormSettings.Rows.Cast<DataRow>().FirstOrDefault(r => (string)r["form"] == form && (string)r["user"] == user)
				?? _ds.DFormSettings.Rows.Add(form, user);
			return new FormSettings(row);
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
			_ds.DSectionSettings.Rows.Clear();
			_ds.DFilterParamSettings.Rows.Clear();
			_ds.DFilterSettings.Rows.Clear();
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
