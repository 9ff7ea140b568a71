using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using System.IO;

using GALRIRIX.Economic.Import.CSVTools;

namespace GALRIRIX.Economic.Import.CSV_AO
{
	/// <summary>
	/// Summary description for CSVConnection.
	/// </summary>
	public class CSVConnection : ISourceBatch
	{
		string _sourceFile;
		CSVProperties  _csvProperties;
        /// <summary>
        /// Здесь всегда пустая строка, т.к. для Csv источником данных является файл
        /// </summary>
        public string SourceTitle
        {
            get { return string.Empty; }
        }
        public bool WantChooseFirstLine
        {
            get { return true; }
        }
        public CSVConnection(string sourceFile, CSVProperties  properties)
		{
			_sourceFile = sourceFile;
			_csvProperties = properties;
		}

        #region ISourceBatch Members

        public void PrepareColumnParsersByDefault(ISource s, SettingsBase settings)
        {
        }

        public IEnumerable GetSourceNames()
        {
            yield return string.Empty;
        }

        public ISource GetSource(int i)
        {
            return new CSVReader(_sourceFile, _csvProperties);
        }

        #region IDisposable Members

        public void Dispose()
        {
        }
        #endregion
        #endregion
    }
	#region Section CSVReader
	public class CSVReader: IDisposable, ISourceRow, ISource
	{
		#region Properties
		StreamReader _reader;
		int _count;
		List<string> _columnValue;
		List<string> _columnHeader;
		char _delimiter;
		bool _floodDelimiter;
		char _limiterString;
		int _widthColumn;
		int _startWithLineNumber;
		long _dataStart; // where the data begins, after a byte-order mark

		public char Delimiter
		{
			get { return _delimiter; }
			private set { _delimiter = value; }
		}
		public bool FloodDelimiter
		{
			get { return _floodDelimiter; }
			private set { _floodDelimiter = value; }
		}

		public char LimiterString
		{
			get { return _limiterString; }
			private set { _limiterString = value; }
		}

		public int WidthColumn
		{
			get { return _widthColumn; }
			private set { _widthColumn = value; }
		}

        public int StartWithLineNumber
        {
            get { return _startWithLineNumber; }
            private set { _startWithLineNumber = value; }
        }
		#endregion
		public int Count { get { return _count; } }
        public Common.Russian_numeral ColumnTitle
        {
            get { return new  Common.Russian_numeral("Столбец", "Столбца", "Столбцов"); }
        }

        public string GetSourceName()
        {
            return string.Empty;
        }

        public string PrepareImportNote(DateTime time, SettingsBase settings, int irow)
        {
            return string.Empty;
        }

        public IEnumerable GetColumnNames()
        {
            ArrayList names = new ArrayList();
            for (int i = 0; i < _columnHeader.Count; i++)
                names.Add((i + 1).ToString());
            return names;
        }

        public IEnumerable GetRows()
        {
            foreach (List<string> line in ReadLine())
            {
                // The reader itself is yielded as the row, so a row's values are valid only until
                // the enumerator advances; afterwards GetColumnValue has no current line.
                _columnValue = line;
                yield return this;
                _columnValue = null;
            }
        }

        public IEnumerable GetExactRows(int FromRow)
        {
            // Rewinds to the first data byte: the reader strips a byte-order mark only on its first
            // read, so a rewind to zero would put the mark into the first value.
            _reader.BaseStream.Position = _dataStart;
            _reader.DiscardBufferedData();
            StartWithLineNumber = FromRow + 1;
            foreach (List<string> line in ReadLine())
            {
                _columnValue = line;
                yield return this;
                _columnValue = null;
            }
        }

        public string GetColumnValue(int icolumn)
        {
            // A row shorter than the header yields empty strings for the missing columns instead
            // of throwing.
            if (icolumn > _columnValue.Count - 1)
                return string.Empty;
            return _columnValue[icolumn];
        }

		/// <summary>
		/// Resolves the encoding, skips any byte-order mark, counts the lines and parses them to
		/// learn the column count; the stream is rewound so that reading starts at the first data
		/// byte, after the mark.
		/// </summary>
		public CSVReader(string file, CSVProperties properties)
		{
            Encoding code = Encoding.Default;
            // A value without ':' is matched by substring in a fixed order, so the last name found
            // wins and an unknown name keeps the default ANSI code page; a value with ':' is read
            // as a numeric code page from the part before the colon, and a non-numeric prefix
            // throws.
            if (properties.Encoding != null && properties.Encoding.Length>0)
            {
                string[] split = properties.Encoding.Split(':');
                if (split.Length == 1)
                {
                    string s = properties.Encoding.ToLower();
                    if (s.IndexOf("ansi") >= 0) code = Encoding.Default;
                    if (s.IndexOf("utf-8") >= 0) code = Encoding.UTF8;
                    if (s.IndexOf("utf-7") >= 0) code = Encoding.UTF7;
                    if (s.IndexOf("utf-32") >= 0) code = Encoding.UTF32;
                    if (s.IndexOf("ascii") >= 0) code = Encoding.ASCII;
                    if (s.IndexOf("unicode") >= 0) code = Encoding.Unicode;
                    if (s.IndexOf("cp866") >= 0) code = Encoding.GetEncoding(866); //DOS Russian   к.р.
                    if (s.IndexOf("cp1251") >= 0) code = Encoding.GetEncoding(1251);//Win  Russian   в.о.
                }
                else code = Encoding.GetEncoding(int.Parse(split[0]));
            }
            FileInfo flInfo = new FileInfo(file);
            if (!flInfo.Exists)
            {
                throw new Exception("File not found");
            }
            byte[] preamble = code.GetPreamble();
            // метод для чтения файла 
            _reader = new StreamReader(file, code);
            // Reads the encoding's preamble byte by byte; on the first mismatch the stream goes
            // back to zero, so a file without a byte-order mark loses no data.
            for (int i = 0; i < preamble.Length; i++)
            {
                if (preamble[i] != _reader.BaseStream.ReadByte())
                {
                    _reader.BaseStream.Position = 0;
                    break;
                }
            }
            _dataStart = _reader.BaseStream.Position;
			// The counting pass rewinds the base stream itself; the reader keeps no buffered data
			// at that point because only the stream position has been touched.
			_count = GetCountCsvLine();
            FloodDelimiter = properties.FloodDelimiter;
            LimiterString = properties.EndString;
            Delimiter = properties.Delimiter;
			//первая строка с данными
			StartWithLineNumber = 1;
			//чтение первой строки что б получить информацию о количестве колонок
			_columnHeader = GetStringCsv(_reader.ReadLine());
			// A line ending in empty values ("Иванов;") gives fewer columns than the lines below
			// it, so the header is padded with empty values up to the longest line.
			foreach (List<string> line in ReadLine())
				while (_columnHeader.Count < line.Count)
					_columnHeader.Add(string.Empty);
			// DiscardBufferedData is required after moving Position, otherwise the next ReadLine
			// would return text buffered from the reads above.
			_reader.BaseStream.Position = _dataStart;
			_reader.DiscardBufferedData();
		}
		#region CSVReader Methods
		public void Dispose()
		{
			if (_reader != null) _reader.Dispose();
			if (_columnValue != null) _columnValue = null;
		}
		/// <summary>
		/// Количество строк в csv файле
		/// </summary>
		/// <returns></returns>
		private int GetCountCsvLine()
		{
			int count = 0;
			_reader.BaseStream.Position = _dataStart;
			while (!_reader.EndOfStream)
			{
				string str = _reader.ReadLine();
				if (str != null) count++;
			}
			_reader.BaseStream.Position = _dataStart;
			return count;
		}
		public IEnumerable<string> ReadHeader()
		{
            return _columnHeader;
		}
		
		/// <summary>
		/// Для разделения столбцов по
		/// известной ширине, без разделителя 
		/// </summary>
		/// <param name="columns"></param>
		/// <param name="str"></param>
		private void GetColumnWidth(List<string> columns, string str)
		{
			StringBuilder column = new StringBuilder();
			for (int i = 0; i < str.Length;i++)
			{
				column.Append(str[i]);
				// Cuts a column every WidthColumn characters; with width 3, "abcdefgh" gives "abc"
				// and "def", and the trailing partial "gh" is added after the loop.
				if ((i + 1) % WidthColumn == 0 && i != 0)
				{
					columns.Add(column.ToString().Trim());
                    column.Length = 0;
				}
			}
			if (column.Length > 0)
				columns.Add(column.ToString().Trim());
		}
		/// <summary>
		/// Парсинг данных из понятного строкового формата
		/// </summary>
		/// <param name="columns">список со столбцами</param>
		/// <param name="str">строка для парсинга</param>
		private void GetColumnDelimiter(List<string> columns, string str)
		{
			StringBuilder column = new StringBuilder();
			
			for (int i = 0; i < str.Length; i++)
			{
                // Inside a quoted value a doubled quote becomes one quote, and the value ends at a
                // quote followed by the delimiter or at the last character of the line; the
                // closing quote is left for the outer loop, which skips it because it is not the
                // delimiter.
                if ( LimiterString == str[i] )
				{
					for(++i; ;i++) // считываем значения до следующего разделителя прсле строкового ограничителя
					{
                        // When the line ends inside the quotes, the loop stops on the last
                        // character without appending it.
                        if (str.Length - 1 == i || LimiterString == str[i] && str[i + 1] == Delimiter)
							break;
                        if (LimiterString == str[i] && LimiterString == str[i+1])
						{
                            column.Append(LimiterString);// т.к. встретили еще одни ограничители, то их не пропускаем в столбец
							i++;// второй ограничитель пропускаем
						}
						else column.Append(str[i]);
					}// for
				}// rf is LimiterString
                else if (Delimiter != str[i]) //строку не ограничивали
				{
					// добавляем все что не является разделителем ни по какому условию
					//проверок на ограничитель нет, т.к. отсутствует
					column.Append(str[i]);
				}// else
				// поиск разделителя и добавление строки в список
                if (Delimiter == str[i] || str.Length - 1 == i)
				{
                    // With FloodDelimiter, a run of delimiters closes only one column, so "a;;b"
                    // gives "a" and "b" rather than an empty column between them.
                    if (FloodDelimiter && i + 1 <= str.Length - 1)
                    {
                        if (str[i + 1] == Delimiter)
                        {
                            continue;
                        }
                    }
					// A line ending in the delimiter adds no trailing empty column, because the
					// last delimiter and the end-of-line check coincide.
					columns.Add(column.ToString());
                    column.Length = 0; //Для оптимизации
				}//if
			}// for
		}// method
		/// <summary>
		/// Метод разделения информации по столбцам
		/// </summary>
		/// <param name="str">Строка для анализа</param>
		/// <returns>Список столбцов</returns>
		private List<string> GetStringCsv(string str)
		{
			List<string> columns = new List<string>();
			if (WidthColumn != 0)
			{
				// значит заданна ширина столбца, разделителя нет
				GetColumnWidth(columns, str);
				
			}else //используем разделитель для разделения по столбцам
			{
				GetColumnDelimiter(columns, str);
			}
			return columns;
		}
		/// <summary>
		/// Чтение csv файла
		/// </summary>
		/// <returns></returns>
		public IEnumerable<List<string>> ReadLine()
        {
            StringBuilder buf = new StringBuilder();
            // Line numbers start at 1 and rows before StartWithLineNumber are read and discarded.
            for(int i = 1; !_reader.EndOfStream; ++i)
            {
                buf.Length = 0;
                buf.Append(_reader.ReadLine());
                if (i >= StartWithLineNumber)
                    yield return GetStringCsv(buf.ToString());
            }
        }
		#endregion
	}

	#endregion
}
