namespace GALRIRIX.Common.USettings
{
	using System;
	using System.Collections;
	using System.Linq;

	using Xceed.Grid;

	/// <summary>
	/// Набор настроек колонок одного грида: именованный вид пользователя или вид по умолчанию.
	/// Держит свои строки в собственном DSSettings, так что правки не попадают в хранилище
	/// UserSettings, пока набор не добавлен туда и не сохранен.
	/// </summary>
	public class GridSettings : ICloneable
	{
		internal DSSettings _ds = new DSSettings();
		private string _grid;
		private string _user;
		private string _name;
		private bool _isDefault;

		/// <summary>
		/// Настройки по умолчанию, по которым Update дополняет колонки.
		/// </summary>
		public GridSettings DefaultSettings;

		public GridSettings(string grid, string user, string name, bool isDefault)
		{
			_grid = grid;
			_user = user ?? "";
			_name = name ?? "";
			_isDefault = isDefault;
		}

		public string Grid { get { return _grid; } }
		public string User { get { return _user; } }
		public string Name { get { return _name; } }
		public bool IsDefault { get { return _isDefault; } }

		/// <summary>
		/// Ключ набора в хранилище: грид, пользователь (если задан) и имя через точку.
		/// </summary>
		public string Key { get { return MakeKey(_grid, _user, _name); } }

		internal static string MakeKey(string grid, string user, string name)
		{
			return grid + "." + (user == "" ? "" : user + ".") + name;
		}

		/// <summary>
		/// Колонки в порядке добавления.
		/// </summary>
		public IList Columns
		{
			get
			{
				ArrayList res = new ArrayList();
				foreach (DSSettings.DColumnSettingsRow row in _ds.DColumnSettings.Rows)
					res.Add(new ColumnSettings(row));
				return res;
			}
		}

		/// <summary>
		/// Колонка по ключу; null, если такой нет.
		/// </summary>
		public ColumnSettings GetColumnSettings(string name)
		{
			foreach (ColumnSettings column in Columns)
				if (column.Name == name)
					return column;
			return null;
		}

		/// <summary>
		/// Добавляет колонку с этим ключом, если ее еще нет.
		/// </summary>
		public ColumnSettings AddColumnSettings(string name)
		{
			ColumnSettings column = GetColumnSettings(name);
			return column ?? ColumnSettings.AddColumnSettings(_ds, name, Key);
		}

		public IList GetVisibleColumns()
		{
			return Select(c => c.Visible, c => c.VisibleIndex);
		}

		/// <summary>
		/// Колонки группировки в порядке уровней.
		/// </summary>
		public IList GetGroupedColumns()
		{
			return Select(c => c.GroupIndex >= 0, c => c.GroupIndex);
		}

		/// <summary>
		/// Колонки сортировки без колонок группировки, в порядке сортировки.
		/// </summary>
		public IList GetSortedNoGroupedColumns()
		{
			return Select(c => c.SortIndex >= 0 && c.GroupIndex < 0, c => c.SortIndex);
		}

		/// <summary>
		/// Перенумеровывает сортировку: сначала колонки группировки по уровням, затем прочие
		/// отсортированные колонки в прежнем порядке.
		/// </summary>
		public void ResetSortIndex()
		{
			IList grouped = GetGroupedColumns();
			IList sorted = GetSortedNoGroupedColumns();
			int index = 0;
			foreach (ColumnSettings column in grouped)
				column.SortIndex = index++;
			foreach (ColumnSettings column in sorted)
				column.SortIndex = index++;
		}

		/// <summary>
		/// Добавляет колонки, которые есть в настройках по умолчанию и нет в этом наборе.
		/// </summary>
		public void Update()
		{
			if (DefaultSettings == null || DefaultSettings == this)
				return;
			foreach (ColumnSettings column in DefaultSettings.Columns)
				if (GetColumnSettings(column.Name) == null)
					AddColumnSettings(column.Name).FillFromColumnSettings(column);
		}

		/// <summary>
		/// Возвращает колонкам значения из настроек по умолчанию.
		/// </summary>
		public void SetDefault()
		{
			foreach (ColumnSettings column in DefaultSettings.Columns)
				AddColumnSettings(column.Name).FillFromColumnSettings(column);
		}

		public void Rename(string name)
		{
			_name = name;
			foreach (DSSettings.DColumnSettingsRow row in _ds.DColumnSettings.Rows)
				row.key_grid = Key;
		}

		public object Clone()
		{
			GridSettings copy = new GridSettings(_grid, _user, _name, _isDefault);
			copy.DefaultSettings = DefaultSettings;
			copy._ds = (DSSettings)_ds.Copy();
			return copy;
		}

		/// <summary>
		/// Записывает набор в хранилище пользователя и сохраняет файл.
		/// </summary>
		public void Save()
		{
			UserSettings.Instance.SafeAddGridSettings(this);
			UserSettings.Instance.Save();
		}

		/// <summary>
		/// Переносит в набор ширину, видимость, место и сортировку колонок грида, затем сохраняет его.
		/// </summary>
		public void Save(GridControl grid)
		{
			foreach (Column column in grid.Columns)
			{
				ColumnSettings setting = GetColumnSettings(column.FieldName);
				if (setting == null) continue;
				setting.Width = column.Width;
				setting.Visible = column.Visible;
				setting.VisibleIndex = column.VisibleIndex;
				setting.SortDirection = column.SortDirection;
				setting.SortIndex = column.SortDirection == SortDirection.None ? -1 : grid.SortedColumns.IndexOf(column);
			}
			Save();
		}

		public override string ToString()
		{
			return _name;
		}

		private IList Select(Func<ColumnSettings, bool> filter, Func<ColumnSettings, int> order)
		{
			return new ArrayList(Columns.Cast<ColumnSettings>().Where(filter).OrderBy(order).ToArray());
		}
	}
}
