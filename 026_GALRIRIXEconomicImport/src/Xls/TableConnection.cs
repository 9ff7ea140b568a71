/*
 * Opens an Excel workbook through COM automation and offers its worksheets as import sources.
 * ExcelApplication starts Excel and takes a culture from Excel's UI language; the wrapper classes
 * reach Excel members by late binding with that culture and release their COM object on Dispose.
 * TableConnection opens the workbook in its constructor, lists sheet names, builds one Source per
 * requested index and, on Dispose, frees the workbook before the application. Calls into Excel run
 * inside BookmarkThreadCulture so the thread culture matches Excel's. Enumerator walks a Source's
 * rows and serves cell text from its ExcelCells array.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;

using Excel;
using Office = Microsoft.Office.Core;
using GALRIRIX.Common;
using log4net;

namespace GALRIRIX.Economic.Import.Xls
{
	/// <summary>
	/// Holds one COM object with its runtime type and culture; Dispose releases the object and sets
	/// it to null, so a second Dispose does nothing.
	/// </summary>
	public class ComObjectWrapper: IDisposable
	{
		public CultureInfo m_Culture;
		public object m_Object;
		public Type m_Type;
		
		public ComObjectWrapper(CultureInfo culture, object obj)
		{
			m_Culture = culture;
			m_Object = obj;
			m_Type = m_Object.GetType();
		}
		public void Dispose()
		{
			if (m_Object != null)
			{
				if (Marshal.IsComObject(m_Object)) Marshal.ReleaseComObject(m_Object);
				m_Object = null;
			}
		}
		
		public object MemberGet(string name)
		{
			// Passing both GetProperty and InvokeMethod lets one call reach a property or a method
			// of that name; the culture goes to the binder for argument conversion.
			return m_Type.InvokeMember(name, System.Reflection.BindingFlags.GetProperty | System.Reflection.BindingFlags.InvokeMethod, null, m_Object, null, m_Culture);
		}
		public object MemberGet(string name, object arg)
		{
			return m_Type.InvokeMember(name, System.Reflection.BindingFlags.GetProperty | System.Reflection.BindingFlags.InvokeMethod, null, m_Object, new object[]{arg}, m_Culture);
		}
		public object MemberGet(string name, object[] args)
		{
			return m_Type.InvokeMember(name, System.Reflection.BindingFlags.GetProperty | System.Reflection.BindingFlags.InvokeMethod, null, m_Object, args, m_Culture);
		}
	}
	
	public class ExcelSpecialCells: ComObjectWrapper
	{
		public ExcelSpecialCells(CultureInfo culture, object  cells):base(culture, cells)
		{}
		
		public   int           Row()      { return (int) MemberGet("Row"); }
		public   int           Column()   { return (int) MemberGet("Column"); }
	}
	
	public class ExcelRange: ComObjectWrapper
	{
		public ExcelRange(CultureInfo culture, object range):base(culture, range)
		{}
		
		/// <summary>
		/// For a multi-cell range Excel returns a two-dimensional array with bounds starting at 1.
		/// </summary>
		public   object[,]     Value()    { return (object[,]) MemberGet("Value"); }
		public   object[,]     Value2()   { return (object[,]) MemberGet("Value2"); }
	}
	
	public class ExcelCells: ComObjectWrapper
	{
		public ExcelCells(CultureInfo culture, object cells):base(culture, cells)
		{}
		
		/// <summary>
		/// Type.Missing fills SpecialCells' optional second argument.
		/// </summary>
		public   ExcelSpecialCells  SpecialCells(Excel.XlCellType ctype)     { return new ExcelSpecialCells(m_Culture, MemberGet("SpecialCells", new object[]{ctype, Type.Missing})); }
		public   ExcelRange         Range(string a1, string a2)             { return new ExcelRange(m_Culture, MemberGet("Range", new object[]{a1, a2})); }
	}
	
	public class ExcelSheet: ComObjectWrapper
	{
		public ExcelSheet(CultureInfo culture, object sheet):base(culture, sheet)
		{}
		
		public   string        Name()   { return (string)MemberGet("Name"); }
		public   ExcelCells    Cells()  { return new ExcelCells(m_Culture, MemberGet("Cells")); } 
	}
	
	public class ExcelSheets: ComObjectWrapper
	{
		public ExcelSheets(CultureInfo culture, object sheets):base(culture, sheets)
		{}
		
		public   int           Count()          { return (int)     MemberGet("Count"); }
		/// <summary>
		/// Turns the zero-based i into Excel's one-based index: i = 0 asks for the first sheet.
		/// </summary>
		public   ExcelSheet    Item(int i)      { return new ExcelSheet(m_Culture, MemberGet("Item", i + 1)); }
	}
	
	public class ExcelWorkbook: ComObjectWrapper
	{
		public ExcelWorkbook(CultureInfo culture, object workbook):base(culture, workbook)
		{}
		
		public   ExcelSheets   Sheets() { return new ExcelSheets(m_Culture, MemberGet("Sheets")); }
	}
	
	
	public class ExcelWorkbooks: ComObjectWrapper
	{
		public ExcelWorkbooks(CultureInfo culture, object workbooks):base(culture, workbooks)
		{}
		
		public   void          Close()                { MemberGet("Close"); }
		/// <summary>
		/// Close runs first, so any workbook open in this Excel instance is closed before FileName
		/// opens; the Type.Missing values leave Open's optional parameters at their defaults.
		/// </summary>
		public   ExcelWorkbook OpenWorkbook(string FileName)  { Close(); return new ExcelWorkbook(m_Culture, MemberGet("Open", new object[]{FileName, 
	            													Type.Missing, Type.Missing, Type.Missing,Type.Missing, 
	            													Type.Missing, Type.Missing, Type.Missing, Type.Missing, 
	            													Type.Missing, Type.Missing, Type.Missing, Type.Missing})); } 
	}
	
	
	public class ExcelApplication: IDisposable
	{
		private CultureInfo m_Culture;          
	   	private ApplicationClass m_App;
	   	private Type m_Type;
	
	   	public ExcelApplication()
	   	{
    		m_App = new ApplicationClass();
    		m_Type = m_App.GetType();      
    		// The culture comes from the Excel UI language ID, so numbers and dates in late-bound
    		// calls are converted the way this Excel expects.
    		int id = m_App.LanguageSettings.get_LanguageID(Office.MsoAppLanguageID.msoLanguageIDUI);
    		m_Culture = new CultureInfo(id);
	   	}
	   	
	   	public ExcelWorkbooks Workbooks()      { return new ExcelWorkbooks(m_Culture, 
	   		m_Type.InvokeMember("Workbooks", System.Reflection.BindingFlags.GetProperty, 
	   		                    null, m_App, null, m_Culture)); }
		
		/// <summary>
		/// Write-only; TableConnection sets it to false before opening the file.
		/// </summary>
		public bool DisplayAlerts { set { m_Type.InvokeMember("DisplayAlerts", System.Reflection.BindingFlags.SetProperty, 
		                                                      null, m_App, new object[]{value}, m_Culture); } }
		
		
		/// <summary>
		/// Swaps the current thread's culture on creation and puts the old one back on Dispose;
		/// clearing m_OldCulture keeps a second Dispose from restoring again.
		/// </summary>
		private class CultureTransaction: IDisposable
		{
			private Thread m_thread;
			private CultureInfo m_OldCulture;
			
			public CultureTransaction(CultureInfo culture)
			{
				m_thread=Thread.CurrentThread;
		        m_OldCulture=m_thread.CurrentCulture;
		        m_thread.CurrentCulture = culture;
			}
			
			public void Dispose()
			{
				if (m_OldCulture != null)
				{
					m_thread.CurrentCulture = m_OldCulture;
					m_OldCulture = null;
				}
			}
		}
		
		/// <summary>
		/// Meant for a using block around calls into Excel.
		/// </summary>
		public IDisposable BookmarkThreadCulture()  { return new CultureTransaction(m_Culture); }
		
	   	public void Dispose()
	   	{
	   		if (m_App != null)
	   		{
	   			// The nested try/finally blocks make each step run even if the one before throws:
	   			// close workbooks, quit, release the object, then clear the field.
	   			try
	   			{
	   				using (ExcelWorkbooks workbooks = Workbooks())
	   					workbooks.Close();
	   			}
	   			finally
	   			{
	   				try
	   				{
		    			m_App.Quit();
	    			}
	   				finally
	   				{
	   					try
	   					{
		    				if (Marshal.IsComObject(m_App)) Marshal.ReleaseComObject(m_App);
		    			}
	   					finally
	    				{
		    				m_App = null;
		    				// Collecting, waiting for finalizers and collecting again lets
		    				// leftover runtime wrappers of Excel objects release their references,
		    				// so the Excel process can exit.
		    				GC.Collect(GC.MaxGeneration);
							GC.WaitForPendingFinalizers();
							GC.Collect(GC.MaxGeneration);
	    				}
	    			}
	   			}
	   		}
		}
	}
	
	
	/// <summary>
	/// Обертка для источника данных, представленных в виде таблицы(источник - Microsoft Excel)
	/// </summary>
	public class TableConnection: ISourceBatch
	{
        private static readonly ILog log = log4net.LogManager.GetLogger( MethodInfo.GetCurrentMethod().DeclaringType );
        ExcelApplication m_Application;
		ExcelWorkbook m_Workbook;
		
		public TableConnection(string FileName)
		{
			m_Application = new ExcelApplication();
			using (m_Application.BookmarkThreadCulture())
			{
				m_Application.DisplayAlerts = false;
                log.Info( string.Format("open \"{0}\"", FileName) );
                // The workbooks collection wrapper is released at once; only the opened workbook
                // is kept, in m_Workbook, for the connection's lifetime.
                using (ExcelWorkbooks workbooks = m_Application.Workbooks())
					m_Workbook = workbooks.OpenWorkbook(FileName);
			}
		}

        #region ISourceBatch Members
        /// <summary>
        /// Для таблиц создавать программно парсеры для столбцов пока не предвидится.
        /// </summary>
        /// <param name="s"></param>
        public void PrepareColumnParsersByDefault(ISource s, SettingsBase settings)
        {
        }

        public ISource GetSource(int i)
        {
            // Each call builds a new Source over the same application and workbook.
            return new Source(m_Application, m_Workbook, i);
        }

        public void Dispose()
		{
			// The workbook is released before the application, inside the culture scope;
			// m_Application is cleared afterwards, so a repeated Dispose does nothing.
			if (m_Application != null)
			{
				using (m_Application.BookmarkThreadCulture()){
					if (m_Workbook != null)
					{
						m_Workbook.Dispose();
						m_Workbook = null;
					}
					m_Application.Dispose();
				}
				m_Application = null;
			}
		}

        public IEnumerable GetSourceNames()
        {
            using (m_Application.BookmarkThreadCulture())
            {
                ArrayList sheetNames = new ArrayList();
                // Every sheet wrapper is disposed right after its name is read; names come back in
                // Excel's order, first sheet at position 0.
                using (ExcelSheets sheets = m_Workbook.Sheets())
                    for (int count = sheets.Count(), i = 0; i < count; i++)
                        using (ExcelSheet ws = sheets.Item(i))
                            sheetNames.Add(ws.Name());
                return sheetNames;
            }
        }
        /// <summary>
        /// Возвращает лист
        /// </summary>
        public string SourceTitle
        {
            get { return "Лист"; }
        }
        public bool WantChooseFirstLine
        {
            get { return true; }
        }
        #endregion
    }

    /// <summary>
    /// Acts as both the iterator and the row: Current returns this, so values read after a later
    /// MoveNext come from the new row.
    /// </summary>
    public class Enumerator: IEnumerator, ISourceRow
	{
		private Source m_Worksheet;
		private int m_Position;

        internal Enumerator(Source source)
        {
            m_Worksheet=source;
            // Starts one row before _notEnumeratedRow so that the first MoveNext lands on it.
            m_Position=m_Worksheet._notEnumeratedRow-1;
        }

        #region IEnumerator Members

        public bool MoveNext()
        {
            m_Position++;
            // With _notEnumeratedRow 2 and _rowsCount 5, MoveNext returns true for rows 2, 3, 4
            // and 5, then false.
            return (m_Position <= m_Worksheet._rowsCount);
        }

        public void Reset()
        {
            m_Position=m_Worksheet._notEnumeratedRow-1;
        }

        public object Current
        {
            get
            {
                return this;
            }
        }

        #endregion

        public string GetColumnValue(int icolumn)
        {
            if (m_Worksheet.ExcelCells == null) return "";
            // icolumn is zero-based and the cell array one-based, so 0 reads column 1; a null cell
            // yields an empty string.
            object value = m_Worksheet.ExcelCells[m_Position, icolumn+1];
            return (value!=null)? value.ToString():"";
        }
	}
}
