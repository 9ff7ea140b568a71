// Stand-in for Excel's object model (Microsoft.Office.Interop.Excel; built a second time as the
// older tlbimp namespace "Excel" in Interop.Excel). No Excel runs here: a Workbook holds the
// cells of an .xls/.xlsx file read and written through NPOI (an HTML page's tables are read into
// a new .xls workbook, as Excel opens one). Only the members the callers use are here.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Net;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using NPOI.HSSF.UserModel;
using NPOI.SS;
using NPOI.SS.UserModel;
using NPOI.SS.Util;
using NPOI.XSSF.UserModel;

#if OLD_NAMESPACE
namespace Excel
#else
namespace Microsoft.Office.Interop.Excel
#endif
{
	using Office = Microsoft.Office.Core;

	public enum XlFileFormat { xlCSV = 6, xlHtml = 44, xlOpenXMLWorkbook = 51, xlExcel8 = 56, xlWorkbookNormal = -4143, xlWorkbookDefault = 51 }
	public enum XlSaveAsAccessMode { xlNoChange = 1, xlShared = 2, xlExclusive = 3 }
	public enum XlCellType { xlCellTypeConstants = 2, xlCellTypeBlanks = 4, xlCellTypeLastCell = 11, xlCellTypeVisible = 12 }

	public class Window
	{
		public string Caption { get; set; }
	}

	public class Application
	{
		private readonly Workbooks _workbooks;
		private readonly Window _window = new Window();
		public Application() { _workbooks = new Workbooks(this); }
		public Workbooks Workbooks { get { return _workbooks; } }
		public Workbook ActiveWorkbook { get { return _workbooks.Count > 0 ? _workbooks[_workbooks.Count] : null; } }
		public Window ActiveWindow { get { return _window; } }
		public Office.LanguageSettings LanguageSettings { get { return new Office.LanguageSettings(); } }
		public bool Visible { get; set; }
		public bool DisplayAlerts { get; set; }
		public bool ScreenUpdating { get; set; }
		/// <summary>Closes every workbook without saving, as Excel does with alerts off.</summary>
		public void Quit() { _workbooks.Close(); }
	}

#if !OLD_NAMESPACE
	[ProgId("Excel.Application")]
#endif
	public class ApplicationClass : Application { }

	public class Workbooks : IEnumerable
	{
		private readonly Application _app;
		private readonly List<Workbook> _books = new List<Workbook>();
		internal Workbooks(Application app) { _app = app; }

		public Workbook Open(object Filename, object UpdateLinks = null, object ReadOnly = null, object Format = null, object Password = null,
		                     object WriteResPassword = null, object IgnoreReadOnlyRecommended = null, object Origin = null, object Delimiter = null,
		                     object Editable = null, object Notify = null, object Converter = null, object AddToMru = null, object Local = null, object CorruptLoad = null)
		{
			string path = Path.GetFullPath((string)Filename);
			Workbook book = new Workbook(_app, Workbook.Read(path), path);
			book.ReadOnly = ReadOnly is bool && (bool)ReadOnly;
			_books.Add(book);
			return book;
		}

		/// <summary>The late-bound form: the file name and Excel's remaining arguments, as Type.Missing.</summary>
		public Workbook Open(object Filename, params object[] rest) { return Open(Filename, null, null); }

		/// <summary>A new unsaved workbook, a copy of the template file when one is given.</summary>
		public Workbook Add(object Template = null)
		{
			string template = Template as string;
			Workbook book = new Workbook(_app, template != null ? Workbook.Read(Path.GetFullPath(template)) : Workbook.NewBook(false), null);
			if (template == null) book.Book.CreateSheet("Лист1");
			_books.Add(book);
			return book;
		}

		public void Close() { _books.Clear(); }
		internal void Remove(Workbook book) { _books.Remove(book); }
		public int Count { get { return _books.Count; } }
		public Workbook this[object Index] { get { return Index is string ? _books.Find(b => b.Name == (string)Index) : _books[Convert.ToInt32(Index) - 1]; } }
		public IEnumerator GetEnumerator() { return _books.ToArray().GetEnumerator(); }
	}

	public class Workbook
	{
		internal readonly IWorkbook Book;
		private readonly Application _app;
		private string _path;
		public Workbook(Application app, IWorkbook book, string path) { _app = app; Book = book; _path = path; Saved = path != null; }

		internal static IWorkbook NewBook(bool xlsx) { return xlsx ? (IWorkbook)new XSSFWorkbook() : new HSSFWorkbook(); }

		internal static IWorkbook Read(string path)
		{
			byte[] data = File.ReadAllBytes(path);
			string head = Encoding.UTF8.GetString(data, 0, Math.Min(data.Length, 1024)).TrimStart('\uFEFF', ' ', '\r', '\n', '\t');
			if (head.StartsWith("<")) return ReadHtml(Encoding.UTF8.GetString(data));
			using (MemoryStream stream = new MemoryStream(data)) return WorkbookFactory.Create(stream);
		}

		/// <summary>Each HTML table row becomes a sheet row; numbers in the invariant form become numeric cells.</summary>
		private static IWorkbook ReadHtml(string html)
		{
			IWorkbook book = NewBook(false);
			ISheet sheet = book.CreateSheet("Лист1");
			int r = 0;
			foreach (Match row in Regex.Matches(html, @"<tr\b[^>]*>(.*?)</tr>", RegexOptions.Singleline | RegexOptions.IgnoreCase))
			{
				IRow cells = sheet.CreateRow(r++);
				int c = 0;
				foreach (Match cell in Regex.Matches(row.Groups[1].Value, @"<t[dh]\b[^>]*>(.*?)</t[dh]>", RegexOptions.Singleline | RegexOptions.IgnoreCase))
				{
					string text = WebUtility.HtmlDecode(Regex.Replace(cell.Groups[1].Value, "<[^>]*>", "")).Replace('\u00A0', ' ').Trim();
					double number;
					if (double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out number)) cells.CreateCell(c++).SetCellValue(number);
					else cells.CreateCell(c++).SetCellValue(text);
				}
			}
			return book;
		}

		public string Name { get { return _path == null ? "Книга1" : Path.GetFileName(_path); } }
		public string FullName { get { return _path; } }
		public bool ReadOnly { get; internal set; }
		public bool Saved { get; set; }
		public Names Names { get { return new Names(this); } }
		public Sheets Sheets { get { return new Sheets(this); } }
		public Sheets Worksheets { get { return Sheets; } }
		public void Activate() { }

		public void Save()
		{
			if (_path == null) throw new InvalidOperationException("The workbook has no file yet: use SaveAs.");
			SaveCopyAs(_path);
			Saved = true;
		}

		/// <summary>Writes the workbook in the format it was read in (.xls or .xlsx), whatever FileFormat asks.</summary>
		public void SaveAs(object Filename = null, object FileFormat = null, object Password = null, object WriteResPassword = null, object ReadOnlyRecommended = null,
		                   object CreateBackup = null, XlSaveAsAccessMode AccessMode = XlSaveAsAccessMode.xlNoChange, object ConflictResolution = null,
		                   object AddToMru = null, object TextCodepage = null, object TextVisualLayout = null, object Local = null)
		{
			_path = Path.GetFullPath((string)Filename);
			ReadOnly = false;
			Save();
		}

		public void SaveCopyAs(object Filename)
		{
			using (FileStream stream = new FileStream((string)Filename, FileMode.Create, FileAccess.Write)) Book.Write(stream, true);
		}

		public void Close(object SaveChanges = null, object Filename = null, object RouteWorkbook = null)
		{
			if (SaveChanges is bool && (bool)SaveChanges)
			{
				if (Filename is string) SaveAs(Filename); else Save();
			}
			_app.Workbooks.Remove(this);
		}
	}

	public class Names : IEnumerable
	{
		private readonly Workbook _book;
		internal Names(Workbook book) { _book = book; }
		public int Count { get { return _book.Book.NumberOfNames; } }
		public Name Item(object Index, object IndexLocal = null, object RefersTo = null)
		{
			if (Index is string) return new NameClass(_book, _book.Book.GetName((string)Index));
			return new NameClass(_book, _book.Book.GetNameAt(Convert.ToInt32(Index) - 1));
		}
		public IEnumerator GetEnumerator()
		{
			List<Name> names = new List<Name>();
			for (int i = 1; i <= Count; i++) names.Add(Item(i));
			return names.GetEnumerator();
		}
	}

	/// <summary>An interface, as in Excel, so that it can carry a member of its own name.</summary>
	public interface Name
	{
		string Name { get; }
		string RefersTo { get; }
		Range RefersToRange { get; }
	}

	internal class NameClass : Name
	{
		private readonly Workbook _book;
		private readonly IName _name;
		internal NameClass(Workbook book, IName name) { _book = book; _name = name; }
		public string Name { get { return _name.NameName; } }
		public string RefersTo { get { return "=" + _name.RefersToFormula; } }
		public Range RefersToRange
		{
			get
			{
				AreaReference area = new AreaReference(_name.RefersToFormula, _book.Book.SpreadsheetVersion);
				Worksheet sheet = Worksheet.Of(_book, _book.Book.GetSheet(area.FirstCell.SheetName));
				return new RangeClass(sheet, area.FirstCell.Row + 1, area.FirstCell.Col + 1, area.LastCell.Row + 1, area.LastCell.Col + 1);
			}
		}
	}


	public class Sheets : IEnumerable
	{
		private readonly Workbook _book;
		internal Sheets(Workbook book) { _book = book; }
		public int Count { get { return _book.Book.NumberOfSheets; } }
		/// <summary>By 1-based number or by sheet name.</summary>
		public Worksheet this[object Index]
		{
			get
			{
				ISheet sheet = Index is string ? _book.Book.GetSheet((string)Index) : _book.Book.GetSheetAt(Convert.ToInt32(Index) - 1);
				if (sheet == null) throw new ArgumentException("No sheet " + Index);
				return Worksheet.Of(_book, sheet);
			}
		}
		public IEnumerator GetEnumerator()
		{
			List<Worksheet> sheets = new List<Worksheet>();
			for (int i = 1; i <= Count; i++) sheets.Add(this[i]);
			return sheets.GetEnumerator();
		}
	}

	public interface _Worksheet
	{
		int Index { get; }
		string Name { get; }
	}

	public class Worksheet : _Worksheet
	{
		internal readonly Workbook Book;
		internal readonly ISheet Sheet;
		internal Worksheet(Workbook book, ISheet sheet) { Book = book; Sheet = sheet; }
		/// <summary>Under Office a sheet casts to both interops' _Worksheet: this interop's sheets take the older one's too.</summary>
		internal static Worksheet Of(Workbook book, ISheet sheet)
		{
#if OLD_NAMESPACE
			return new Worksheet(book, sheet);
#else
			return new SheetOfBothInterops(book, sheet);
#endif
		}
		public string Name { get { return Sheet.SheetName; } }
		public int Index { get { return Book.Book.GetSheetIndex(Sheet) + 1; } }
		public Range Cells { get { return new RangeClass(this, 1, 1, Book.Book.SpreadsheetVersion.MaxRows, Book.Book.SpreadsheetVersion.MaxColumns); } }
		/// <summary>From the first to the last filled row and column; A1 alone on an empty sheet.</summary>
		public Range UsedRange
		{
			get
			{
				int firstCol = int.MaxValue, lastCol = 0;
				for (int r = Sheet.FirstRowNum; r <= Sheet.LastRowNum; r++)
				{
					IRow row = Sheet.GetRow(r);
					if (row == null || row.LastCellNum <= 0) continue;
					firstCol = Math.Min(firstCol, row.FirstCellNum + 1);
					lastCol = Math.Max(lastCol, row.LastCellNum);
				}
				if (lastCol == 0) return new RangeClass(this, 1, 1, 1, 1);
				return new RangeClass(this, Sheet.FirstRowNum + 1, firstCol, Sheet.LastRowNum + 1, lastCol);
			}
		}
		public Range Range(object Cell1, object Cell2 = null) { return Cells.Range(Cell1, Cell2); }
	}

#if !OLD_NAMESPACE
	/// <summary>A class of its own, so that the users of this interop need no reference to the older one.</summary>
	internal class SheetOfBothInterops : Worksheet, global::Excel._Worksheet
	{
		internal SheetOfBothInterops(Workbook book, ISheet sheet) : base(book, sheet) { }
	}
#endif

	/// <summary>An interface, as in Excel, so that it can carry a member of its own name.</summary>
	public interface Range : IEnumerable
	{
		Worksheet Worksheet { get; }
		int Row { get; }
		int Column { get; }
		Range Rows { get; }
		Range Columns { get; }
		Range Cells { get; }
		int Count { get; }
		Range this[object RowIndex, object ColumnIndex] { get; }
		Range Range(object Cell1, object Cell2 = null);
		Range SpecialCells(XlCellType Type, object Value = null);
		object Value { get; set; }
		object Value2 { get; set; }
		object Text { get; }
	}

	/// <summary>A block of cells, 1-based rows and columns, both ends included.</summary>
	internal class RangeClass : Range
	{
		private readonly Worksheet _sheet;
		private readonly int _row1, _col1, _row2, _col2;
		private readonly int _countBy; // 0 cells, 1 rows, 2 columns
		internal RangeClass(Worksheet sheet, int row1, int col1, int row2, int col2, int countBy = 0)
		{
			_sheet = sheet; _row1 = row1; _col1 = col1; _row2 = row2; _col2 = col2; _countBy = countBy;
		}

		public Worksheet Worksheet { get { return _sheet; } }
		public int Row { get { return _row1; } }
		public int Column { get { return _col1; } }
		public Range Rows { get { return new RangeClass(_sheet, _row1, _col1, _row2, _col2, 1); } }
		public Range Columns { get { return new RangeClass(_sheet, _row1, _col1, _row2, _col2, 2); } }
		public Range Cells { get { return this; } }
		public int Count
		{
			get { return _countBy == 1 ? _row2 - _row1 + 1 : _countBy == 2 ? _col2 - _col1 + 1 : (_row2 - _row1 + 1) * (_col2 - _col1 + 1); }
		}

		/// <summary>The cell at the given 1-based place inside this range.</summary>
		public Range this[object RowIndex, object ColumnIndex]
		{
			get
			{
				int r = _row1 + Convert.ToInt32(RowIndex) - 1, c = _col1 + Convert.ToInt32(ColumnIndex) - 1;
				return new RangeClass(_sheet, r, c, r, c);
			}
		}

		/// <summary>Addresses such as "A1" or "B2:C5", counted from this range's first cell.</summary>
		public Range Range(object Cell1, object Cell2 = null)
		{
			string a1 = (string)Cell1, a2 = Cell2 as string;
			if (a2 == null && a1.Contains(":")) { a2 = a1.Split(':')[1]; a1 = a1.Split(':')[0]; }
			CellReference first = new CellReference(a1), last = new CellReference(a2 ?? a1);
			return new RangeClass(_sheet, _row1 + first.Row, _col1 + first.Col, _row1 + last.Row, _col1 + last.Col);
		}

		public Range SpecialCells(XlCellType Type, object Value = null)
		{
			if (Type != XlCellType.xlCellTypeLastCell) throw new NotSupportedException("SpecialCells " + Type);
			RangeClass used = (RangeClass)_sheet.UsedRange;
			return new RangeClass(_sheet, used._row2, used._col2, used._row2, used._col2);
		}

		/// <summary>One cell's value, or for a block an object[,] counted from 1 as Excel gives it.</summary>
		public object Value
		{
			get
			{
				if (_row1 == _row2 && _col1 == _col2) return GetValue(_row1, _col1);
				object[,] values = (object[,])Array.CreateInstance(typeof(object), new[] { _row2 - _row1 + 1, _col2 - _col1 + 1 }, new[] { 1, 1 });
				for (int r = _row1; r <= _row2; r++)
					for (int c = _col1; c <= _col2; c++)
						values[r - _row1 + 1, c - _col1 + 1] = GetValue(r, c);
				return values;
			}
			set
			{
				object[,] block = value as object[,];
				for (int r = _row1; r <= _row2; r++)
					for (int c = _col1; c <= _col2; c++)
						SetValue(r, c, block != null ? block[r - _row1 + block.GetLowerBound(0), c - _col1 + block.GetLowerBound(1)] : value);
				_sheet.Book.Saved = false;
			}
		}
		public object Value2 { get { return Value; } set { Value = value; } }
		public object Text { get { object v = Value; return v == null ? "" : Convert.ToString(v); } }

		private object GetValue(int r, int c)
		{
			IRow row = _sheet.Sheet.GetRow(r - 1);
			ICell cell = row == null ? null : row.GetCell(c - 1);
			if (cell == null) return null;
			CellType type = cell.CellType == CellType.Formula ? cell.CachedFormulaResultType : cell.CellType;
			switch (type)
			{
				case CellType.Numeric: return DateUtil.IsCellDateFormatted(cell) ? (object)DateUtil.GetJavaDate(cell.NumericCellValue) : cell.NumericCellValue;
				case CellType.String: return cell.StringCellValue.Length == 0 ? null : cell.StringCellValue;
				case CellType.Boolean: return cell.BooleanCellValue;
				case CellType.Error: return (int)cell.ErrorCellValue;
				default: return null;
			}
		}

		private void SetValue(int r, int c, object value)
		{
			IRow row = _sheet.Sheet.GetRow(r - 1) ?? _sheet.Sheet.CreateRow(r - 1);
			ICell cell = row.GetCell(c - 1) ?? row.CreateCell(c - 1);
			if (value == null) cell.SetBlank();
			else if (value is bool) cell.SetCellValue((bool)value);
			else if (value is DateTime) cell.SetCellValue((DateTime)value);
			else if (value is string) cell.SetCellValue((string)value);
			else cell.SetCellValue(Convert.ToDouble(value));
		}

		public IEnumerator GetEnumerator()
		{
			List<Range> cells = new List<Range>();
			for (int r = _row1; r <= _row2; r++)
				for (int c = _col1; c <= _col2; c++)
					cells.Add(new RangeClass(_sheet, r, c, r, c));
			return cells.GetEnumerator();
		}
	}
}
