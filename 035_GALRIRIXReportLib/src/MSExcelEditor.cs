/*
 * Drives an Excel COM instance: it creates the application, opens a workbook, indexes its named
 * ranges, writes string values into them, saves, and releases every COM reference. The expected
 * order is OpenXLS or LoadXLS, then IndexCells before any SetCell, then Save and Quit. OpenHtml
 * instead re-saves a file produced from HTML in workbook format and either shows it or closes
 * Excel. Disconnect releases the cached names, the workbook and the application, then forces
 * garbage collection so the released objects are finalized.
 */
using System;
using System.Collections;
using System.Globalization;
using Excel;
using log4net;
using System.Threading;
using System.Runtime.InteropServices;
using System.IO;
using System.Reflection;


namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// MSExcel editor wrapper.
	/// </summary>
	public class MSExcelEditor : IDocumentEditor
	{
		protected Excel.ApplicationClass _excelApp = null;
		protected Excel.Workbook _excelBook = null;
		/// <summary>
		/// Upper-cased range name to Excel.Name, built by IndexCells; SetCell removes each entry
		/// once it is written.
		/// </summary>
		protected Hashtable _cells = null;

		/// <summary>
		/// Passed for each optional COM argument that should take Excel's default.
		/// </summary>
		protected object MISSING = System.Reflection.Missing.Value;
		protected static ILog _log = LogManager.GetLogger("MSExcelEditor");

		/// <summary>
		/// When true, OpenHtml leaves the resulting workbook open and visible instead of quitting
		/// Excel.
		/// </summary>
		private bool _showDocument = true;

		public bool ShowDocument
		{
			get { return _showDocument; }
			set { _showDocument = value; }
		}
		
		/// <summary>
		/// Generate XLS document from html that has been already generated from xml.
		/// </summary>
		/// <param name="tmpFileName">template xls (blank) file name</param>
		/// <param name="dstFileName">target file with path</param>
		/// <param name="caption">caption for xls file</param>
		public void OpenHtml(string tmpFileName, string dstFileName, string caption)
		{
			string tmpFile = Path.GetFullPath(tmpFileName);
			CreateExcelApplication();

			CultureInfo currCulture = Thread.CurrentThread.CurrentCulture;

			// Switched to en-US while calling Excel; it is restored at the end, also when an
			// exception is thrown.
			Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US");
			try
			{

			_excelBook = _excelApp.Workbooks.Open(tmpFile, MISSING, MISSING, MISSING, MISSING,
												  MISSING, MISSING, MISSING, MISSING, MISSING, 
												  MISSING, MISSING, MISSING);

            // An empty destination means a temporary file, which is deleted after it is reopened
            // for display.
            object dstFile = dstFileName != String.Empty ? dstFileName : Document.MakeTempFileName("xls", "xls");
			object fileFormat = Excel.XlFileFormat.xlWorkbookNormal;

			try
			{
				_excelBook.SaveAs(dstFile, fileFormat, MISSING, MISSING, MISSING,
								  MISSING, Excel.XlSaveAsAccessMode.xlNoChange,
								  MISSING, MISSING, MISSING, MISSING);
			}
			catch (Exception ex)
			{
				_log.Info(string.Format("Сообщение об ошибке: {0}", ex.Message));
				// If SaveAs fails, the error is logged and a copy is written to the same path
				// instead.
				_excelBook.SaveCopyAs(dstFile);
			}

			_excelApp.Workbooks.Close();

			if (ShowDocument)
			{
				// Workbooks.Add opens a new workbook based on the saved file, so the temporary
				// file can be deleted while the copy stays open.
				_excelBook = _excelApp.Workbooks.Add(dstFile);
				if (dstFileName == string.Empty) File.Delete(dstFile.ToString());
				_excelApp.ActiveWindow.Caption = caption;
				// Marking the book unsaved makes Excel ask the user about saving on close.
				_excelBook.Saved = false;
				_excelApp.Visible = true;
			}
			else
			{
				Quit();
			}
			}
			catch
			{
				// On any failure Excel is closed and its references released before the exception
				// is rethrown; the culture is still restored by finally.
				Quit();
				DestroyExcelApplication();
				throw;
			}
			finally
			{
				Thread.CurrentThread.CurrentCulture = currCulture;
			}

			DestroyExcelApplication();
		}

		private void CreateExcelApplication()
		{
			try
			{
				// Failure to create Excel is wrapped with a message about the installation.
				_excelApp = new Excel.ApplicationClass();
			}
			catch (Exception e)
			{
				throw new ApplicationException("Не удалось создать объект Excel. Проверьте что Microsoft Excel корректно установлен на данной машине.", e);
			}
		}

		public void LoadXLS(string template, bool freadonly)
		{
			// An existing application is reused, so ScanCells on several files shares one instance
			// until Quit.
			if (_excelApp == null)
				CreateExcelApplication();

			object readOnly = freadonly;

			_excelBook = _excelApp.Workbooks.Open(template, MISSING, readOnly, MISSING,
                                                  MISSING, MISSING, MISSING, MISSING,
												  MISSING, MISSING, MISSING, MISSING,
                                                  MISSING);
		}

		public void OpenXLS(string FileName, string caption, string dstFileName)
		{
			//создаем приложение
			CreateExcelApplication();

			//создаем выходной файл
            object outFile = dstFileName != string.Empty ? dstFileName : Document.MakeTempFileName("xls", "xls");

			// An existing destination is deleted first because File.Copy does not overwrite.
			if (File.Exists(outFile.ToString()))
				File.Delete(outFile.ToString());

			File.Copy(FileName, outFile.ToString());

			FileInfo tempFile = new FileInfo(outFile.ToString());
			
			// XOR clears a read-only flag copied from the source so Excel can save into the copy.
			if ((tempFile.Attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
				tempFile.Attributes = tempFile.Attributes ^ FileAttributes.ReadOnly;
			
			//строим таблицу ячеек
			LoadXLS(outFile.ToString(), false);
			// Sets the title of the window showing the workbook opened just above.
			_excelApp.ActiveWindow.Caption = caption;
		}
		
		/// <summary>
		/// строит таблицу всех именованных диапазонов
		/// </summary>
		public void IndexCells()
		{
            _cells = new Hashtable();
			Excel.Names names = ((Excel.Workbook)_excelBook).Names;
			
            // Excel's Names collection is 1-based, so the loop runs from 1 to Count.
            for (int i = 1; i <= names.Count; i++)
			{
				Excel.Name name = names.Item(i, MISSING, MISSING);
				// Keys are upper-cased, so SetCell must use upper-case names; when two names
				// differ only in case, the first one is kept.
				string pname = name.Name.ToUpper();
                if (!_cells.ContainsKey(pname))
                    _cells.Add(pname, name);
            }
		}

	    public ArrayList ScanCells()
	    {
	        return ScanCells(false);
	    }

        /// <summary>
        /// Возвращает список полей документа
        /// </summary>
        /// <param name="all">Признак извлекать все типы полей или только Custom</param>
        /// <returns>Список строк полей</returns>
        public ArrayList ScanCells(bool all)
		{
			ArrayList keys = new ArrayList();
			Excel.Names names = ((Excel.Workbook)_excelBook).Names;
			int iLen = names.Count;

            for (int i = 1; i <= iLen; i++)
			{
				Excel.Name name = names.Item(i, MISSING, MISSING);
				string pname = name.Name;

				string[] tokens = pname.Split(new char[] {'.'});

				// Example: if AppPrefix is "APP", "APP.total" yields "total", or "APP.total" when
				// all is true; names without the prefix are skipped.
				if (tokens.Length > 1 && tokens[0] == Config.TheInstance.AppPrefix)
				{
					String decodedFieldName = all ? pname : tokens[1];
                    if (!keys.Contains(decodedFieldName))
                        keys.Add(decodedFieldName);
                }

				// Each Name COM object is released as soon as it is read, since nothing keeps it.
				if (Marshal.IsComObject(name)) Marshal.ReleaseComObject(name);
				name = null;
			}
			return keys;
		}

		public void ScanCells(string fname, ArrayList keys, bool all)
		{
            if (File.Exists(fname))
            {
                // The workbook is opened read-only; a file that does not exist is skipped without
                // error.
                LoadXLS(fname, true);
                foreach (string key in ScanCells(all))
                {
                    if (!keys.Contains(key))
                        keys.Add(key);
                }
                // Quit also releases the application, so each file scanned starts a fresh Excel
                // instance.
                Quit();
            }
		}

		/// <summary>
		/// Сбрасывает значение ячейки документа
		/// </summary>
		/// <param name="cellName"> название ячейки (так как оно задано в форме, т.е. должно начинаться на #) </param>
		/// <param name="Value"> значение ячейки </param>
		public void SetCell(string cellName, string Value)
		{
			try
			{
			    // Unknown names are ignored, and since a written name is removed, a second SetCell
			    // for it does nothing; any exception is logged, not rethrown.
			    if (_cells.ContainsKey(cellName))
				{
                    _log.DebugFormat("Request for replacing field {0}", cellName);
                    Name _cell = (Name)_cells[cellName];
					
					_cell.RefersToRange.Value = Value;

                    _cells.Remove(cellName);
				}
			}
			catch (Exception ex)
			{
				_log.Error("Error to insert values in a cell", ex);
			}
		}

		public void Save()
		{
			if (_excelBook != null)
				_excelBook.Save();
		}
		
		private void Disconnect()
		{
			if (_cells != null)
			{
				// Keys are copied first because changing Hashtable values while enumerating Keys
				// would invalidate the enumerator.
				ArrayList keys = new ArrayList();
				foreach (string key in _cells.Keys)
				{
					keys.Add(key);
				}
				
				foreach (string key in keys)
				{
					if (Marshal.IsComObject(_cells[key])) Marshal.ReleaseComObject(_cells[key]);
					_cells[key] = null;
				}
			}
			
			if (_excelBook != null)
			{
				if (Marshal.IsComObject(_excelBook)) Marshal.ReleaseComObject(_excelBook);
				_excelBook = null;
			}

			if (_excelApp != null)
			{
				if (Marshal.IsComObject(_excelApp)) Marshal.ReleaseComObject(_excelApp);
				_excelApp = null;
			}

			// Collecting, waiting for finalizers and collecting again lets the released wrappers
			// be finalized so Excel can exit.
			GC.Collect(GC.MaxGeneration);
			GC.WaitForPendingFinalizers();
			GC.Collect();
		}

		public void Show()
		{
			// The references are released after making Excel visible, leaving the window running
			// for the user.
			_excelApp.Visible = true;
			DestroyExcelApplication();
		}

		public void Quit()
		{
			try
			{
				if (_excelApp != null)
				{
					// Marks the workbook saved so Quit does not bring up a save prompt; with no
					// open workbook this is skipped.
					if (_excelApp.ActiveWorkbook != null)
						_excelApp.ActiveWorkbook.Saved = true;
					// Errors while quitting are swallowed, so Quit never throws.
					_excelApp.Quit();
					DestroyExcelApplication();
				}
			}
			catch
			{
			}
		}

		private void DestroyExcelApplication()
		{
			Disconnect();
		}
	}
}
