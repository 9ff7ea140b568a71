/*
 * Reads a whole worksheet into memory and serves it as rows. The constructor finds the last used
 * cell and loads the block from A1 to that cell into ExcelCells in one call. It also rewrites
 * values that parse as dates into short date text. GetRows and GetExactRows only set the start row
 * in _notEnumeratedRow and return the source itself, so that row is state shared with the
 * Enumerator from GetEnumerator.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;
using System.Text;
using log4net;

namespace GALRIRIX.Economic.Import.Xls
{
	public class Source : ISource, IEnumerable
	{
		#region IEnumerable Members

		#region Fields
		internal ExcelApplication ExcelApp;
		internal ExcelWorkbook ExcelWorkBook;
		internal int _rowsCount;
		internal int _colsCount;
		internal object[,] ExcelCells;
		internal int _tnum;
		private IList<string> _columnsNames;
		internal int _notEnumeratedRow = 1;
		private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
		#endregion

		internal Source(ExcelApplication app, ExcelWorkbook workbook, int tnum)
		{
			ExcelApp = app;
			ExcelWorkBook = workbook;
			_tnum = tnum;

			using (ExcelApp.BookmarkThreadCulture())
			using (var sheets = ExcelWorkBook.Sheets())
			using (var sheet = sheets.Item(_tnum))
			using (var cells = sheet.Cells())
			using (var range = cells.SpecialCells(Excel.XlCellType.xlCellTypeLastCell))
			{
				_rowsCount = range.Row();
				int max_row = _rowsCount;
				// A last row of 1 is read as two rows, and Count is set back to 1 after loading.
				if (max_row == 1) _rowsCount = 2;
				_colsCount = range.Column();

				ColNoToName(_colsCount);
				try
				{
					GetRows(cells, _colsCount, _rowsCount);
				}
				catch (Exception ex)
				{
					// Retries with 205 columns only when the sheet reported 256 columns and the
					// inner error message contains that HRESULT text; any other failure is
					// rethrown.
					var t = ex.InnerException.Message.Contains("Исключение из HRESULT: 0x800A03EC");
					if (_colsCount != 256 || !t) throw ex;
					_colsCount = 205;
					ColNoToName(_colsCount);
					GetRows(cells, _colsCount, _rowsCount);
				}

				if (max_row == 1)
					_rowsCount = 1;
			}
		}

		private void GetRows(ExcelCells cells, int max_col, int max_row)
		{
			string LastCellName = ColNoToName(max_col);
			using (var excelrange = cells.Range("A1", LastCellName + Convert.ToString((max_row))))
			{
				ExcelCells = excelrange.Value();
				DateTime time;
				// Excel value arrays are 1-based, so both loops start at 1.
				for (int iRow = 1; iRow <= ExcelCells.GetLength(0); iRow++)
				{
					for (int iCol = 1; iCol <= ExcelCells.GetLength(1); iCol++)
					{
						var obj = ExcelCells[iRow, iCol];
						if (obj != null)
						{
							if (obj is Double)
							{
								ExcelCells[iRow, iCol] = ((double)obj);
							}
							else if (DateTime.TryParse(obj.ToString(), out time))
							{
								ExcelCells[iRow, iCol] = time.ToShortDateString();
							}
						}
					}
				}
			}
		}

		#region ISource

		public int Count
		{
			get { return _rowsCount; }
		}

		public string GetSourceName()
		{
			return string.Empty;
		}

		/// <summary>
		/// Builds a column letter name from ASCII codes, with two letters at most. For 28, the
		/// quotient is 1 and the remainder 2, giving codes 65 and 66, so "AB". For 26, the
		/// remainder 0 borrows 26 and becomes code 90, while the first code, 64, is dropped, giving
		/// "Z". For 3 it gives "C", and for 0 or less, empty text.
		/// </summary>
		public string ColNoToName(int colNo)
		{
			ASCIIEncoding ascii = new ASCIIEncoding();
			int ch1 = 0;
			int ch2 = 0;
			int index = 0;
			int len = 2;

			if (colNo <= 0) return "";
			ch1 = colNo / 26;
			ch2 = colNo % 26;

			if (ch2 == 0 && ch1 != 0)
			{
				ch1 += 64 - 1;
				ch2 = ch2 + 64 + 26;
			}
			else
			{
				ch1 += 64;
				ch2 += 64;
			}

			if (ch1 < 65 || ch1 > 90) ch1 = 0;
			if (ch2 < 65 || ch2 > 90) ch2 = 0;

			if (ch1 == 0 && ch2 == 0) return ""; // bad column no

			if (ch1 == 0)
			{
				index = 1;
				len = 1;
			}

			if (ch2 == 0)
			{
				len = 1;
			}

			byte[] code = { Convert.ToByte(ch1), Convert.ToByte(ch2) };
			return ascii.GetString(code, index, len);
		}
		#endregion
		#endregion

		public IEnumerable GetColumnNames()
		{
			// Names come from the first row and are cached; a column whose value cannot be read
			// stops the loop and lowers _colsCount.
			if (_columnsNames == null)
			{
				_columnsNames = new List<string>();
				foreach (ISourceRow row in GetExactRows(0))
				{
					for (int c = 0; c < _colsCount; c++)
					{
						try
						{
							_columnsNames.Add(row.GetColumnValue(c));
						}
						catch (Exception)
						{
							_colsCount = c - 1;
							break;
						}
					}
					break;
				}
			}
			return _columnsNames;
		}

		public IEnumerable GetExactRows(int FromRow)
		{
			int fromRow = FromRow + 1;
			// Clamps the 1-based start to the range 1 through _rowsCount: FromRow 0 gives 1,
			// FromRow -5 gives 1, and FromRow 99 with 40 rows gives 40.
			_notEnumeratedRow = fromRow > _rowsCount ? _rowsCount : fromRow < 1 ? 1 : fromRow;
			return this;
		}

		public IEnumerable GetRows()
		{
			_notEnumeratedRow = 1;
			return this;
		}

		#region IEnumerable Members

		public IEnumerator GetEnumerator()
		{
			return new Enumerator(this);
		}

		#endregion
		#region ISource Members


		public GALRIRIX.Common.Russian_numeral ColumnTitle
		{
			get
			{
				return new GALRIRIX.Common.Russian_numeral("Столбец", "Столбца", "Столбцов");
			}
		}

		public string PrepareImportNote(DateTime time, SettingsBase settings, int irow){
			string file = settings.options.OptWriteAbsolutePathForFile.Checked ? settings.file_name : System.IO.Path.GetFileName(settings.file_name);
			string note = "{0} Импортировано из {1}-й строки {2}-й страницы файла\r\n \"{3}\"";
			// The row number is first_line plus irow, so first_line 3 and irow 5 give row 8.
			return string.Format(note, time, settings.first_line + irow, settings.start_page, file);
		}

		#endregion
	}
}
