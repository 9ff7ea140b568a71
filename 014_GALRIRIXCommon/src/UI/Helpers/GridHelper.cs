using System.Collections;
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
				column.ReadOnly = info.ReadOnly;
				column.Visible = info.Visible;
				column.VisibleIndex = index;
				column.SortIndex = info.SortIndex;
				column.SortDirection = info.SortDir;
				column.GroupIndex = -1;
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

		public static ColumnSettings MakeColumn(GridSettings settings, string fieldName, string title, int width, bool readOnly, bool visible)
		{
			FillGridSettings(settings, new ColumnInfo[] { new ColumnInfo(fieldName, title, width, readOnly, visible) });
			return settings.GetColumnSettings(fieldName);
		}
	}
}
