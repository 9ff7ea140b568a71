using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using GALRIRIX.Common.UI.Grids;
using GALRIRIX.Common.USettings;

namespace GALRIRIX.Common.UI.Helpers
{
	/// <summary>
	/// Построение настроек колонок грида из их описаний.
	/// </summary>
	public class GridHelper
	{
		private GridHelper()
		{
		}

		/// <summary>
		/// Добавляет в настройки колонки по описаниям; колонка без своего места встает после
		/// уже имеющихся.
		/// </summary>
		public static void FillGridSettings(GridSettings settings, IEnumerable columns)
		{
			foreach (ColumnInfo info in columns)
			{
				int index = info.DefaultVisibleIndex >= 0 ? info.DefaultVisibleIndex : settings.Columns.Count;
				ColumnSettings column = settings.AddColumnSettings(info.FieldName);
				column.Title = info.Title;
				column.Width = info.Width;
				column.MinWidth = info.Width;
				column.ReadOnly = info.ReadOnly;
				column.Visible = info.Visible;
				column.VisibleIndex = index;
				column.SortIndex = info.SortIndex;
				column.SortDirection = info.SortDir;
				column.GroupIndex = -1;
				SetFormat(column, info.ColumnType);
			}
		}

		/// <summary>
		/// Денежные колонки — с двумя знаками после запятой и по правому краю, колонки дат — короткой датой.
		/// </summary>
		private static void SetFormat(ColumnSettings column, GridColumnTypes type)
		{
			switch (type)
			{
				case GridColumnTypes.Money:
				case GridColumnTypes.Currency:
				case GridColumnTypes.CurrencyColumn:
					column.FormatSpecifer = "N2";
					column.Aligment = Xceed.Grid.HorizontalAlignment.Right;
					break;
				case GridColumnTypes.Date:
				case GridColumnTypes.DateColumn:
					column.FormatSpecifer = "d";
					break;
			}
		}

		/// <summary>
		/// Растягивает колонки с номерами от first до last (по Columns, видимые) на свободную ширину
		/// сетки, каждую в доле её текущей ширины; прочие колонки не меняются.
		/// </summary>
		public static void SetXceedColumnWidth ( Xceed.Grid.GridControl grid, int first, int last )
		{
			if ( grid.Width == 0 || grid.Columns.Count <= last ) return;
			int total = 0, stretched = 0;
			foreach ( Xceed.Grid.Column c in grid.Columns )
				if ( c.Visible ) total += c.Width;
			for ( int i = first; i <= last; i++ )
				if ( grid.Columns [i].Visible ) stretched += grid.Columns [i].Width;
			if ( grid.RowSelectorPane.Visible ) total += grid.RowSelectorPane.Width;
			int remainder = grid.Width - total - System.Windows.Forms.SystemInformation.VerticalScrollBarWidth - 1;
			if ( stretched == 0 || remainder == 0 ) return;
			for ( int i = first; i <= last; i++ )
				if ( grid.Columns [i].Visible )
					grid.Columns [i].Width += remainder * grid.Columns [i].Width / stretched;
		}

		/// <summary>
		/// Переносит в колонки грида, что есть в настройках, заголовок, ширину (не меньше
		/// минимальной), доступ, формат, выравнивание, видимость и место; колонку, которой в гриде
		/// нет, сначала добавляет (так у шаблона строк есть ячейки до привязки данных). До привязки
		/// (bound = false) прежние колонки убираются: ячейки шаблона строк делаются заново, без
		/// обработчиков, что повесила прежняя загрузка.
		/// </summary>
		public static void SetUpColumns(Xceed.Grid.GridControl grid, GridSettings settings, bool bound = false)
		{
			if (!bound) grid.Columns.Clear();
			foreach (ColumnSettings setting in settings.Columns)
				if (grid.Columns[setting.Name] == null) grid.Columns.Add(new Xceed.Grid.Column(setting.Name));
			foreach (Xceed.Grid.Column column in grid.Columns)
			{
				ColumnSettings setting = settings.GetColumnSettings(column.FieldName);
				if (setting == null) continue;
				column.Title = setting.Title;
				if (setting.Width > 0 || setting.MinWidth > 0) column.Width = Math.Max(setting.Width, setting.MinWidth);
				column.ReadOnly = setting.ReadOnly;
				if (setting.FormatSpecifer != "") column.FormatSpecifier = setting.FormatSpecifer;
				column.HorizontalAlignment = setting.Aligment;
				column.Visible = setting.Visible;
				column.VisibleIndex = setting.VisibleIndex;
			}
		}

		/// <summary>
		/// Привязывает грид к данным; логические колонки показываются флажками.
		/// </summary>
		public static void RefreshData(Xceed.Grid.GridControl grid, object source)
		{
			grid.DataSource = source;
			foreach (Xceed.Grid.Column column in grid.Columns)
				if (column.DataType == typeof(bool) && column.CellViewer == null)
					column.CellViewer = new Xceed.Grid.Editors.GridCheckBox();
		}

		/// <summary>
		/// Показывает колонки из настроек на их местах (с их заголовками и шириной), прочие скрывает.
		/// </summary>
		public static void SetVisibleGrid(Xceed.Grid.GridControl grid, GridSettings settings)
		{
			SetUpColumns(grid, settings, true);
			foreach (Xceed.Grid.Column column in grid.Columns)
			{
				ColumnSettings setting = settings.GetColumnSettings(column.FieldName);
				column.Visible = setting != null && setting.Visible;
				if (setting != null) column.VisibleIndex = setting.VisibleIndex;
			}
		}

		/// <summary>
		/// Сортирует грид по колонкам настроек в порядке их SortIndex; прочие колонки не сортируются.
		/// </summary>
		public static void SetSortedGrid(Xceed.Grid.GridControl grid, GridSettings settings)
		{
			foreach (Xceed.Grid.Column column in grid.Columns)
				column.SortDirection = Xceed.Grid.SortDirection.None;
			foreach (ColumnSettings setting in settings.Columns.Cast<ColumnSettings>().Where(c => c.SortIndex >= 0).OrderBy(c => c.SortIndex))
			{
				Xceed.Grid.Column column = grid.Columns[setting.Name];
				if (column != null) column.SortDirection = setting.SortDirection;
			}
		}

		/// <summary>
		/// Заголовок каждой группы — ее значение в формате колонки группировки.
		/// </summary>
		public static void FormatGroupTitles(Xceed.Grid.GridControl grid)
		{
			FormatGroupTitles(grid, grid.Groups);
		}

		private static void FormatGroupTitles(Xceed.Grid.GridControl grid, IList<Xceed.Grid.Group> groups)
		{
			foreach (Xceed.Grid.Group group in groups)
			{
				Xceed.Grid.Column column = grid.Columns[group.GroupBy];
				IFormattable value = group.Key as IFormattable;
				group.Title = value != null && column != null && !string.IsNullOrEmpty(column.FormatSpecifier)
					? value.ToString(column.FormatSpecifier, null) : Convert.ToString(group.Key);
				FormatGroupTitles(grid, group.Groups);
			}
		}

		public static ColumnSettings MakeColumn(GridSettings settings, string fieldName, string title, int width, bool readOnly, bool visible)
		{
			return MakeColumn(settings, fieldName, title, width, readOnly, visible, GridColumnTypes.Default);
		}

		public static ColumnSettings MakeColumn(GridSettings settings, string fieldName, string title, int width, bool readOnly)
		{
			return MakeColumn(settings, fieldName, title, width, readOnly, true);
		}

		private static ColumnSettings MakeColumn(GridSettings settings, string fieldName, string title, int width, bool readOnly, bool visible, GridColumnTypes type)
		{
			FillGridSettings(settings, new ColumnInfo[] { new ColumnInfo(fieldName, title, width, readOnly, visible, type) });
			return settings.GetColumnSettings(fieldName);
		}

		public static ColumnSettings MakeMoneyColumn(GridSettings settings, string fieldName, string title, int width, bool readOnly)
		{
			return MakeColumn(settings, fieldName, title, width, readOnly, true, GridColumnTypes.Money);
		}

		public static ColumnSettings MakeDateColumn(GridSettings settings, string fieldName, string title, int width, bool readOnly)
		{
			return MakeColumn(settings, fieldName, title, width, readOnly, true, GridColumnTypes.Date);
		}

		public static ColumnSettings MakeBooleanColumn(GridSettings settings, string fieldName, string title, int width, bool readOnly, bool visible)
		{
			return MakeColumn(settings, fieldName, title, width, readOnly, visible, GridColumnTypes.Boolean);
		}

		/// <summary>
		/// Группирует набор по одной колонке (первый уровень); имя, которого нет среди колонок, снимает группировку.
		/// </summary>
		public static void SetGroupGridInfo(GridSettings settings, string column)
		{
			SetGroupsGridInfo(settings, new string[] { column });
		}

		/// <summary>
		/// Группирует набор по колонкам в порядке уровней; прочие колонки не группируются.
		/// </summary>
		public static void SetGroupsGridInfo(GridSettings settings, string[] columns)
		{
			foreach (ColumnSettings column in settings.Columns)
				column.GroupIndex = -1;
			foreach (string name in columns)
				AddGroupGridInfo(settings, name);
		}

		/// <summary>
		/// Добавляет колонку следующим уровнем группировки.
		/// </summary>
		public static void AddGroupGridInfo(GridSettings settings, string column)
		{
			ColumnSettings setting = settings.GetColumnSettings(column);
			if (setting != null && setting.GroupIndex < 0)
				setting.GroupIndex = settings.GetGroupedColumns().Count;
		}

		/// <summary>
		/// Привязывает грид к данным и оставляет в нем только колонки настроек, с их заголовками,
		/// шириной, форматом и видимостью.
		/// </summary>
		public static void SetUpGrid(Xceed.Grid.GridControl grid, GridSettings settings, object source)
		{
			RefreshData(grid, source);
			foreach (Xceed.Grid.Column column in new ArrayList(grid.Columns))
				if (settings.GetColumnSettings(column.FieldName) == null)
					grid.Columns.Remove(column);
			SetVisibleGrid(grid, settings);
		}
	}
}
