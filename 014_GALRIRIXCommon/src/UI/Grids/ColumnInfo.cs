using Xceed.Grid;

namespace GALRIRIX.Common.UI.Grids
{
	/// <summary>
	/// Вид значений колонки грида.
	/// </summary>
	public enum GridColumnTypes
	{
		Default = 0,
		Text,
		Numeric,
		Bool,
		CheckBox,
		// Виды, по которым FillGridSettings задает колонке формат и выравнивание.
		Money,
		Currency,
		CurrencyColumn,
		Decimal,
		NumericMask,
		Int32,
		Date,
		DateColumn,
		DateTime,
		Boolean,
		BoolColumn,
		Image,
		String,
		CharColumn,
		None
	}

	/// <summary>
	/// Описание колонки грида по умолчанию, из которого строятся ее настройки
	/// (GridHelper.FillGridSettings).
	/// </summary>
	public class ColumnInfo
	{
		public string FieldName;
		public string Title;
		public int Width;
		public bool ReadOnly;
		public bool Visible;
		/// <summary>
		/// Место колонки среди видимых; -1 — по порядку описаний.
		/// </summary>
		public int DefaultVisibleIndex = -1;
		public GridColumnTypes ColumnType = GridColumnTypes.Default;
		public SortDirection SortDir = SortDirection.None;
		/// <summary>
		/// -1 — колонка не сортируется.
		/// </summary>
		public int SortIndex = -1;

		public ColumnInfo(string fieldName, string title, int width, bool readOnly)
		{
			FieldName = fieldName;
			Title = title;
			Width = width;
			ReadOnly = readOnly;
			Visible = !string.IsNullOrEmpty(title);
		}

		public ColumnInfo(string fieldName, string title, int width, bool readOnly, bool visible)
			: this(fieldName, title, width, readOnly)
		{
			Visible = visible;
		}

		public ColumnInfo(string fieldName, string title, int width, bool readOnly, bool visible, GridColumnTypes columnType)
			: this(fieldName, title, width, readOnly, visible)
		{
			ColumnType = columnType;
		}

		public ColumnInfo(string fieldName, string title, int width, bool readOnly, bool visible, SortDirection sortDir, int sortIndex)
			: this(fieldName, title, width, readOnly, visible, GridColumnTypes.Default, sortDir, sortIndex)
		{
		}

		public ColumnInfo(string fieldName, string title, int width, bool readOnly, bool visible, GridColumnTypes columnType, SortDirection sortDir)
			: this(fieldName, title, width, readOnly, visible, columnType, sortDir, 0)
		{
		}

		public ColumnInfo(string fieldName, string title, int width, bool readOnly, bool visible, GridColumnTypes columnType, SortDirection sortDir, int sortIndex)
			: this(fieldName, title, width, readOnly, visible, columnType)
		{
			SortDir = sortDir;
			SortIndex = sortIndex;
		}

		/// <summary>
		/// A read-only column of a lookup page (GridPageBase.Columns), shown when it has a title; isSortBy makes it the first sort column.
		/// </summary>
		public ColumnInfo(string fieldName, string title = "", int width = 100, SortDirection isSortBy = SortDirection.None)
			: this(fieldName, title, width, true, !string.IsNullOrEmpty(title), GridColumnTypes.Default, isSortBy, isSortBy == SortDirection.None ? -1 : 0)
		{
		}

		public ColumnInfo(int defaultVisibleIndex, string fieldName, string title, int width, bool readOnly, bool visible)
			: this(fieldName, title, width, readOnly, visible)
		{
			DefaultVisibleIndex = defaultVisibleIndex;
		}

		public ColumnInfo(int defaultVisibleIndex, string fieldName, string title, int width, bool readOnly, bool visible, GridColumnTypes columnType)
			: this(fieldName, title, width, readOnly, visible, columnType)
		{
			DefaultVisibleIndex = defaultVisibleIndex;
		}
	}
}
