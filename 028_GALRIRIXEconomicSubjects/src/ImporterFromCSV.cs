/*
 * Imports legal persons from a semicolon-separated text file into a home. Do skips the first line
 * and passes each following line to ReadOneLine_ShouldStop. That method checks the field count,
 * then creates a legal person in its own transaction with a name, zip code, address line and an
 * optional email. ProcessAdd commits the transaction and reports progress; on a duplicate it
 * registers a conflict and rolls back. Progress is measured in bytes of the file stream, and any
 * message handler can stop the import early.
 */
using System;
using System.Collections;
using System.Text;

using GALRIRIX.Common;
using System.IO;

using GALRIRIX.Economic.Import;
using GALRIRIX.BLL;
using GALRIRIX.Merger;

namespace GALRIRIX.Economic.Subjects
{
	/// <summary>
	/// Class ImporterFromCSV - вычитывает файл формата CSV во home
	/// </summary>
	public class ImporterFromCSV : AbstractImporterFromFileBase
	{
		/// <summary>
		/// Only ';' splits fields. There is no quote-aware parsing, so a semicolon inside a quoted
		/// name also splits it.
		/// </summary>
		private static char[] ms_delimiters = new char[]{';'};

		/// <summary>
		/// Progress total (the file length in bytes) and the stream position after the line being
		/// processed.
		/// </summary>
		private long m_process_length;
		private long m_process_pos;
		
		//contruction
		public ImporterFromCSV(IHome home, string fname) : base(new SubjectsImporterResolve(home), fname)
		{
		}
		public ImporterFromCSV(IHome home, string fname, bool WriteAbsolutePathForFile) : base(new SubjectsImporterResolve(home), fname,WriteAbsolutePathForFile)
		{
		}

		//
		//message builders

		private IMessageBuilder CreateInfoMessage(GALRIRIX.Economic.Subjects.ISubject em, int line_num)
		{
			return new InfoMessageBuilder(em,line_num);
		}
		/// <summary>
		/// Message text carries the line number and the subject's list name, for example "7-я
		/// строка : &lt;name&gt;".
		/// </summary>
		private class InfoMessageBuilder : IMessageBuilder
		{
			protected GALRIRIX.Economic.Subjects.ISubject m_Subject;
			protected int m_LineNumber;
			public InfoMessageBuilder(GALRIRIX.Economic.Subjects.ISubject em, int line_num)
			{
				m_Subject = em;
				m_LineNumber = line_num;
			}
			public virtual string MessageText
			{
				get { return string.Format("{0}-я строка : <{1}>",m_LineNumber, SubjectUtil.NameForList(m_Subject)); }
			}
		}

		private IMessageBuilder CreateInfoTransactionMessage(GALRIRIX.Economic.Subjects.ISubject em, int line_num, IEnumerable warnings)
		{
			return new TransactionInfoMessageBuilder(em,line_num, warnings);
		}
		private class TransactionInfoMessageBuilder : InfoMessageBuilder
		{
			private IEnumerable m_warnings;
			public TransactionInfoMessageBuilder(GALRIRIX.Economic.Subjects.ISubject em, int line_num, IEnumerable warnings) : base(em,line_num)
			{
				m_warnings = warnings;
			}
			public override string MessageText
			{
				get
				{
					StringBuilder txt = new StringBuilder();
					txt.AppendFormat("При добавлении объекта, прочитанного из {0}-й строки <{1}>",m_LineNumber, SubjectUtil.NameForList(m_Subject));
					foreach(string warning in m_warnings)
					{
						txt.Append("\r\n");
						txt.Append("  ");
						txt.Append(warning);
					}
					return txt.ToString(); 
				}
			}
		}
				
		private IMessageBuilder CreateAlreadyExistsMessage(GALRIRIX.Economic.Subjects.ISubject em, int line_num)
		{
			return new AlreadyExistsMessageBuilder(em,line_num);
		}
		private class AlreadyExistsMessageBuilder : InfoMessageBuilder
		{
			public AlreadyExistsMessageBuilder(GALRIRIX.Economic.Subjects.ISubject em, int line_num) : base(em,line_num)
			{}
			public override string MessageText
			{
				get
				{
					string name = SubjectUtil.NameForList(m_Subject);
					return string.Format("объект из {0}-й строки уже есть в базе (<{1}>)",m_LineNumber, name); 
				}
			}
		}

		public override void Do()
		{
			// Opened with Encoding.Default before the try block. The finally closes it even on an
			// early return.
			StreamReader sr = new StreamReader(m_FileName,Encoding.Default);
			Stream stream = sr.BaseStream;
			
			m_process_length = stream.Length;
			try
			{
				// Пауза, 'старт'
				ProcessProgress_Start(m_process_length,CreateStartMessage(m_process_length));
				
				// Пропуск первой строки
				if (sr.ReadLine() != null)
				{
					// line_num is 1 for the first data line, which is the second physical line of
					// the file. An empty file skips this block, so no finish message is sent.
					string one_string;
					int line_num = 1;
					int read_count = 0;
					int add_count = 0;
				
					// Чтение остальных строк :)
					while((one_string = sr.ReadLine()) != null)
					{
						// Set before the line is processed, so all messages for the line report
						// the stream position after it. Buffering makes this value approximate.
						m_process_pos = stream.Position;
						if (ReadOneLine_ShouldStop(one_string,line_num,ref read_count, ref add_count))
							return;
						line_num ++;
					}
					// Пауза, 'финиш'
					ProcessProgress_Finish(m_process_length,m_process_length,CreateFinishMessage(read_count, add_count));
				}
			}
			finally
			{
				sr.Close();
			}
		}

		/// <summary>
		/// Field layout is name;zip;address with an optional ;email. "A;101000;Street" gives 3
		/// tokens, "A;101000;Street;a@b" gives 4, and "A;101000" is rejected. A trailing ';' gives
		/// 4 tokens with an empty email. Returns true to stop.
		/// </summary>
		private bool ReadOneLine_ShouldStop(string line, int line_num, ref int read_count, ref int add_count)
		{
			// Формат файла:
			// ^(.+);(\d+);(.+)(;(.+)?)
			string[] masTokens = line.Split(ms_delimiters);
			// A wrong field count only produces a warning. The line is skipped, and the import
			// stops only if the warning handler says so.
			if (masTokens.Length != 3 && masTokens.Length != 4)
			{
				string msg = string.Format("неправильный формат в строке {0}!",line_num);
				if (ProcessWarning_DoStop(m_process_length,m_process_pos,new StringMessageBuilder(msg)))
					return true;
			}
			else
			{
				// Each line gets its own transaction. The legal person is added to it before its
				// fields are set.
				ITransaction t = ImporterResolve.Home.StartTransaction();
				ILegalPerson lp = ((IHome)ImporterResolve.Home).AddLegalPerson(t);

				// Краткое наименование
				string name = ReadUnQuotedString(masTokens[0]);
				// The same unquoted first field fills both ShortName and Name. Only this field
				// goes through ReadUnQuotedString; the other fields are stored as they appear.
				lp.ShortName = name;
				// Полное наименование
				lp.Name = name;

				// Адрес
				IFullAddressed fullAddressed = lp as IFullAddressed;
				// The legal address is used when the object implements IFullAddressed. Otherwise
				// it is cast to IPostAddressed and its Address is used, which throws if neither
				// interface is present.
				IAddress address = (fullAddressed == null) ? ((IPostAddressed)lp).Address : fullAddressed.LegalAddress;

				// Индекс
				((GALRIRIX.Common.USettings.IAddressWithoutProvince)address).ZipCode = masTokens[1];
				// Строка (адреса)
				((GALRIRIX.Common.USettings.IAddressWithoutProvince)address).AddressLine = masTokens[2];

				// The email field is set only when a fourth field exists.
				if (masTokens.Length == 4)
					lp.Email = masTokens[3];

				// Следует рассчитывать, что абсолютный путь к файлу, из которого читаются данные, хоть куда-то пригождается
				string fname = WriteAbsolutePathForFile ? m_FileName : Path.GetFileName(m_FileName);

				// When enabled, the note is replaced rather than appended, and records the time,
				// line number and file name.
				if (WriteImportSourceToNote)
					lp.Note = string.Format("{0} Импортировано из {1} строки файла\r\n \"{2}\"",ImporterResolve.Home.TimeProvider.Now, line_num, fname); 

				// Чтение строки
				read_count ++;
				
				// Запись объекта в БД
				if (ProcessAdd(lp,t,line_num,ref add_count))
					return true;
			} // else (проверка формата строки) 
			return false;
		}

		/// <summary>
		/// Commits and reports a single subject. It returns true when the process should stop.
		/// </summary>
		private bool ProcessAdd(GALRIRIX.Economic.Subjects.ISubject em, ITransaction t, int line_num, ref int add_count)
		{
			try
			{
				t.Commit();
				// Counted only after Commit succeeds. A duplicate throws before this line, so it
				// is not counted.
				add_count ++;
				IEnumerable warnings = t.Warnings;
				return (warnings == null) ? ProcessProgress_DoStop(m_process_length,m_process_pos,CreateInfoMessage(em,line_num)) : ProcessWarning_DoStop(m_process_length,m_process_pos,CreateInfoTransactionMessage(em,line_num,warnings));
			}
			catch(DuplicatedEconomicItemException de)
			{
				// Повтор - пропустить строку
				bool ret_int = ProcessWarning_DoStop(m_process_length,m_process_pos,CreateAlreadyExistsMessage((GALRIRIX.Economic.Subjects.ISubject)de.m_NewItem,line_num));
				// дополнительная обработка при наличии конфликтов
				ImporterResolve.SafeRegisterConflict(de);
				// The duplicate is rolled back after the conflict is registered, so only the
				// conflict record keeps the new data.
				t.Rollback();
				return ret_int;
			}
		}

                private static
                string ReadUnQuotedString(string line)
                {
                        // Removes one pair of enclosing quotes, then turns doubled quotes into
                        // single ones. Example: "\"A \"\"B\"\"\"" becomes A "B". Without enclosing
                        // quotes, only the doubled-quote replacement applies.
                        if (line.StartsWith("\"") && line.EndsWith("\""))
                        {
                                line = line.Remove(0,1);
                                line = line.Remove(line.Length - 1,1);
                        }
                        line = line.Replace("\"\"","\"");
                        return line;
                }


	}
}
