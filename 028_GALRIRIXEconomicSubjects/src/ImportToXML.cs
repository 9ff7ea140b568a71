/*
 * Imports legal and natural persons from XML into a home, either from a string or from a file. The
 * two concrete importers open an XmlTextReader, set a progress total and call the shared
 * Do(reader, stream, ...). That method walks every element and dispatches LegalPerson and
 * NaturalPerson nodes to handlers. Each handler opens a transaction, adds a new subject, fills it
 * from the XML, adds an import note and blocker, and commits. Duplicates go to a replaceable
 * delegate that either records a conflict and rolls back, or merges through a resolver. The fields
 * for progress and current line/position are shared by all these steps and by the message
 * builders.
 */
using System;
using System.IO;
using System.Text;
using System.Collections;
using System.Xml;

using GALRIRIX.Common;

using GALRIRIX.BLL;

using GALRIRIX.Economic.Import;
using GALRIRIX.Merger;

namespace GALRIRIX.Economic.Subjects
{

	/// <summary>
	/// Summary description for ImportFromXML.
	/// </summary>
	public abstract class ImportFromXMLBase : AbstractImporterFromFileBase
	{
		/// <summary>
		/// Progress total and current position. For the file importer these are bytes of the
		/// underlying stream; for the string importer they are line counts.
		/// </summary>
		protected long process_length;
		protected long process_pos;

		/// <summary>
		/// Line and position of the element being imported. They are captured before each subject
		/// is read, and read afterwards by the message factories, the import note and the duplicate
		/// handlers.
		/// </summary>
		protected int line_num;
		protected int line_pos;

		public abstract override void Do();

		// Конструкторы
		public ImportFromXMLBase(IHome home, string fname) : base(new SubjectsImporterResolve(home), fname)
		{}
		public ImportFromXMLBase(IHome home, string fname, bool WriteAbsolutePathForFile) : base(new SubjectsImporterResolve(home), fname,WriteAbsolutePathForFile)
		{}

		//
		// InfoMessageBuilder
		public class InfoMessageBuilder : IMessageBuilder
		{
			protected ISubject m_Subject;
			protected int line_number;
			protected int line_position;
			
			public InfoMessageBuilder(ISubject em, int line_num, int line_pos)
			{
				m_Subject = em;
				line_number = line_num;
				line_position = line_pos;
			}
			public virtual
			string MessageText
			{
				get { return string.Format("{0}-я позиция {1}-й строки : <{2}>",line_position, line_number, SubjectUtil.NameForList(m_Subject)); }
			}
		}

		public
		IMessageBuilder CreateInfoMessage(ISubject em, int line_num, int line_pos)
		{
			return new InfoMessageBuilder(em,line_num, line_pos);
		}
		
		
		//
		// TransactionWarningsMessageBuilder
		public class TransactionWarningsMessageBuilder : InfoMessageBuilder
		{
			private IEnumerable m_warnings;
			
			public TransactionWarningsMessageBuilder(ISubject em, int line_num, int line_pos, IEnumerable warnings) : base(em,line_num, line_pos)
			{
				m_warnings = warnings;
			}
			
			public override
			string MessageText
			{
				get
				{
					StringBuilder txt = new StringBuilder();
					// Each warning from the transaction is appended on its own line, indented by
					// two spaces, after the header sentence.
					txt.AppendFormat("При добавлении объекта, прочитанного из {0}-й позиции {1}-й строки <{2}>",line_position, line_number, SubjectUtil.NameForList(m_Subject));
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
				
		public
		IMessageBuilder CreateTransactionWarningsMessage(ISubject em, int line_num, int line_pos, IEnumerable warnings)
		{
			return new TransactionWarningsMessageBuilder(em,line_num, line_pos,warnings);
		}

		
		//
		// AlreadyExistsMessageBuilder
		public class AlreadyExistsMessageBuilder : InfoMessageBuilder
		{
			private bool m_update;
			
			public AlreadyExistsMessageBuilder(ISubject em, int line_num, int line_pos, bool willUpdate) : base(em,line_num, line_pos)
			{
				m_update = willUpdate;
			}
			
			public override
			string MessageText
			{
				get
				{
					string name = SubjectUtil.NameForList(m_Subject);
					// The replacement notice is appended only when willUpdate is true.
					// CreateAlreadyExistsMessage passes false and CreateAlreadyExistsUpdateMessage
					// passes true.
					return string.Format(
						"объект из {0}-й позиции {1}-й строки уже есть в базе (<{2}>){3}",
						line_position,line_number, 
						name,
						!m_update ? "" : "\r\n   данные объекта в базе заменяются на импортируемые.."
						); 
				}
			}
		}
		
		public
		IMessageBuilder CreateAlreadyExistsMessage(ISubject em, int line_num, int line_pos)
		{
			return new AlreadyExistsMessageBuilder(em,line_num, line_pos,false);
		}
		public
		IMessageBuilder CreateAlreadyExistsUpdateMessage(ISubject em, int line_num, int line_pos)
		{
			return new AlreadyExistsMessageBuilder(em,line_num, line_pos,true);
		}

		/// <summary>
		/// Commits the subject's transaction and reports the result. The return value is true when
		/// the process should stop.
		/// </summary>
		public
		bool CommitAddSubject_DoStop(ISubject em, ITransaction t, int read_count, ref int add_count)
		{
			try
			{
				t.Commit();
			}
			catch(DuplicatedEconomicItemException de)
			{
				// On a duplicate, the handler in m_ProcessDuplicatedSubjectException_DoStop
				// decides both what happens to the transaction and whether to stop. add_count is
				// not incremented.
				return m_ProcessDuplicatedSubjectException_DoStop(t,de,this);
			}
			add_count ++;
			IEnumerable warnings = t.Warnings;
			// A null Warnings value gives an ordinary progress message. Any warnings are reported
			// as one combined warning message.
			return (warnings == null) ? ProcessProgress_DoStop(process_length,process_pos,CreateInfoMessage(em,line_num,line_pos)) : ProcessWarning_DoStop(process_length,process_pos,CreateTransactionWarningsMessage(em,line_num,line_pos,warnings));
		}
		
		/// <summary>
		/// Appends the source file name, as a full path or just the file name depending on
		/// WriteAbsolutePathForFile. ImporterFromXMLString overrides this to add nothing, because
		/// its m_FileName holds the XML text itself.
		/// </summary>
		public virtual void AppendFileNameNote(StringBuilder txt)
		{
			// Следует рассчитывать, что абсолютный путь к файлу, из которого читаются данные, хоть куда-то пригождается
			string fname = WriteAbsolutePathForFile ? m_FileName : Path.GetFileName(m_FileName);
			txt.Append(" файла\r\n \"");
			txt.Append(fname);
			txt.Append("\"");
		}
		
		private void AddImportNote(ISubject em)
		{
			if (WriteImportSourceToNote)
			{
				StringBuilder txt = new StringBuilder();
				
				if (string.IsNullOrEmpty(em.Note) == false)
				{
					txt.Append(em.Note);
					txt.Append("\r\n---\r\n");
				}

				txt.Append(ImporterResolve.Home.TimeProvider.Now);
				txt.Append(" Импортировано из ");
				
				txt.Append(line_pos); txt.Append("-й позиции ");
				txt.Append(line_num); txt.Append(" строки");
				
				AppendFileNameNote(txt);
				em.Note = txt.ToString();
			}
		}

		/// <summary>
		/// Sets the importer's blocker value only when it is non-empty and the subject implements
		/// IBlocked. Other subjects are left unchanged.
		/// </summary>
		private void AddBlocker(ISubject em)
		{
			if (string.IsNullOrEmpty(this.m_UseBlocker) == false)
			{
				IBlocked blockable = em as IBlocked;
				if (blockable != null)
				{
					blockable.Blocker = m_UseBlocker;
				}
			}
		}
		
		/// <summary>
		/// A new transaction is opened for each element, and the subject is added inside it before
		/// its fields are read, so the commit decides whether it is kept. read_count rises for
		/// every element read, duplicates included; add_count rises only on a successful commit.
		/// </summary>
		public bool ProcessLegalPerson_DoStop(XmlTextReader xmlReader, ref int read_count, ref int add_count)
		{
			ITransaction t = this.ImporterResolve.Home.StartTransaction();
			ILegalPerson lp = ((IHome)this.ImporterResolve.Home).AddLegalPerson(t);
			LegalPersonUtil.ReadFromXml(xmlReader,lp);

			AddImportNote(lp);
			this.AddBlocker(lp);
			
			read_count ++;
			return CommitAddSubject_DoStop(lp,t,read_count,ref add_count);
		}

		public bool ProcessNaturalPerson_DoStop(XmlTextReader xmlReader, ref int read_count, ref int add_count)
		{
			ITransaction t = this.ImporterResolve.Home.StartTransaction();
			INaturalPerson nat = ((IHome)this.ImporterResolve.Home).AddNaturalPerson(t);
			NaturalPersonUtil.ReadFromXml(xmlReader,nat);

			AddImportNote(nat);
			this.AddBlocker(nat);

			read_count ++;
			return CommitAddSubject_DoStop(nat,t,read_count,ref add_count);
		}
		
		/// <summary>
		/// Прочитать один ХМЛ-узел 
		/// </summary>
		/// <param name="xmlReader"></param>
		/// <param name="read_count"></param>
		/// <param name="add_count"></param>
		/// <returns>true - stop :|</returns>
		protected 
		bool ReadXmlReaderNode_ShouldStop(XmlTextReader xmlReader, ref int read_count, ref int add_count)
		{
			// The position is captured before the subject is read, so messages and notes point at
			// the start of the element.
			line_num = xmlReader.LineNumber;
			line_pos = xmlReader.LinePosition;
			
			bool ret_bool = false;
			// Only LegalPerson and NaturalPerson elements are imported. Any other element,
			// including the EconomicMembers root, is skipped and returns false, so the import
			// continues.
			switch(xmlReader.Name)
			{
				case "LegalPerson":
					ret_bool = ProcessLegalPerson_DoStop(xmlReader,ref read_count, ref add_count);
					break;
				case "NaturalPerson":
					ret_bool = ProcessNaturalPerson_DoStop(xmlReader,ref read_count, ref add_count);
					break;
				default :
					break;
			}
			
			return ret_bool;
		}

		
		/// <summary>
		/// Shared import loop. It sends the start message, visits every element node, stops as soon
		/// as a handler asks to, and then sends the finish message with the read and added counts.
		/// An exception from the reader skips the finish message here; callers catch XmlException
		/// and send it themselves.
		/// </summary>
		public
		void Do(XmlTextReader xmlReader, Stream BaseStream, ref int read_count, ref int add_count)
		{
			// Пауза, 'старт'
			ProcessProgress_Start(process_length,CreateStartMessage(process_length));

			while(xmlReader.Read())
			{
				// Чтение очередного экономического объекта
				if (xmlReader.NodeType == XmlNodeType.Element /* если встречается, это главный элемент */)
				{
					if (this.ReadXmlReaderNode_ShouldStop(xmlReader,ref read_count,ref add_count)) break;
					// Progress uses the stream position when a stream is given, and the reader's
					// line number otherwise, which matches the units of process_length.
					process_pos = (BaseStream == null) ? xmlReader.LineNumber : BaseStream.Position;
				}
			}
			// Пауза, 'финиш'
			ProcessProgress_Finish(process_length,process_length,CreateFinishMessage(read_count, add_count));
		}
		
		
		// 
		// m_ProcessDuplicatedSubjectException_DoStop
		// 
		public delegate bool Delegate_ProcessDuplicatedSubjectException_DoStop(
			ITransaction t,
			DuplicatedEconomicItemException de,
			ImportFromXMLBase importer
			);
		/// <summary>
		/// Replaceable duplicate handler. It is created lazily on first read and defaults to
		/// ProcessDuplicatedSubjectException_SafeRegisterConflict_DoStop. Callers can set the
		/// delegate from CreateProcessDuplicatedSubjectException_MergeBasedOnNew_DoStop to merge
		/// instead.
		/// </summary>
		private Delegate_ProcessDuplicatedSubjectException_DoStop m_sm_ProcessDuplicatedSubjectException_DoStop;
		public Delegate_ProcessDuplicatedSubjectException_DoStop m_ProcessDuplicatedSubjectException_DoStop
		{
			get 
			{
				if (m_sm_ProcessDuplicatedSubjectException_DoStop == null)
				{
					m_sm_ProcessDuplicatedSubjectException_DoStop = new Delegate_ProcessDuplicatedSubjectException_DoStop(ProcessDuplicatedSubjectException_SafeRegisterConflict_DoStop);
				}
				return m_sm_ProcessDuplicatedSubjectException_DoStop;
			}
			set { m_sm_ProcessDuplicatedSubjectException_DoStop = value; }
		}
		
		/// <summary>
		/// Default duplicate handling. It reports an "already exists" warning at the current line
		/// and position, registers a conflict with the resolver, and rolls back the transaction. It
		/// returns whether the warning handler asked to stop.
		/// </summary>
		public static
		bool ProcessDuplicatedSubjectException_SafeRegisterConflict_DoStop(
			ITransaction t,
			DuplicatedEconomicItemException de,
			ImportFromXMLBase importer
			)
		{
				// Повтор - пропустить строку
				bool ret_int = importer.ProcessWarning_DoStop(
					importer.process_length,importer.process_pos,
					importer.CreateAlreadyExistsMessage((ISubject)de.m_NewItem,importer.line_num,importer.line_pos)
					);
				// дополнительная обработка при наличии конфликтов
				importer.ImporterResolve.SafeRegisterConflict(de);
				// Rollback comes after the conflict is registered, so the new subject is not
				// stored; the conflict record holds both items.
				t.Rollback();
				return ret_int;
		}
		
		public static
		Delegate_ProcessDuplicatedSubjectException_DoStop CreateProcessDuplicatedSubjectException_MergeBasedOnNew_DoStop(
			IResolver resolver
			)
		{
			// Merging handler. It reports the "already exists, will be replaced" warning, then
			// passes the transaction with the old and new items to resolver.ResolveMerge. This
			// path does not roll back the transaction itself.
			return (new Delegate_ProcessDuplicatedSubjectException_DoStop
				(
					delegate(ITransaction t,
						 DuplicatedEconomicItemException de,
						 ImportFromXMLBase importer)
					{
						bool ret_bool = importer.ProcessWarning_DoStop(
							importer.process_length,importer.process_pos,
							importer.CreateAlreadyExistsUpdateMessage((ISubject)de.m_NewItem,importer.line_num,importer.line_pos)
							);
						resolver.ResolveMerge(t,de.m_OldItem,de.m_NewItem);
						return ret_bool;
					}
				
				));
		}

	} //end of class ImportFromXMLBase
	
	/// <summary>
	/// ImporterFromXMLString - вычитывает xml из строки
	/// </summary>
	public class ImporterFromXMLString : ImportFromXMLBase
	{
		/// <summary>
		/// The XML text is passed in the fname parameter, so m_FileName holds the document itself
		/// rather than a path.
		/// </summary>
		public ImporterFromXMLString(IHome home, string xmlstring)
			: base(home, xmlstring)
		{}

		public override void AppendFileNameNote(StringBuilder txt)
		{
			// Ничего.
		}

		/// <summary>
		/// Counts '\n' characters. For example, "a\nb\nc" gives 2.
		/// </summary>
		protected 
		int GetLengthAsLineNumberCounter(string txt)
		{
			int counter = 0;
			foreach(char c in txt)
			{
				if ('\n' == c) counter ++;
			}
			return counter;
		}
		
		protected override 
		IMessageBuilder CreateStartMessage(long length)
		{
			return new StartMessageBuilder(length);
		}
		protected class StartMessageBuilder : IMessageBuilder
		{
			private long m_length;
			public StartMessageBuilder(long length){m_length = length;}
			
			public string MessageText
			{
				get { return string.Format("Начинается чтение xml текста ({0} строк)", m_length); }
			}
		}
		
		
		public override 
		void Do()
		{            
			StringReader txt = null;
			XmlTextReader xmlReader = null;
			
			int read_count = 0;
			int add_count = 0;

			try
			{
				// The line count is the newline count plus one, so "a\nb" counts as 2 lines.
				// Progress then follows xmlReader.LineNumber because no stream is passed.
				process_length = this.GetLengthAsLineNumberCounter(m_FileName) + 1;
				txt = new StringReader(m_FileName);
				xmlReader = new XmlTextReader(txt);
				// With XmlResolver set to null, the reader does not fetch external DTDs or
				// entities named in the XML.
				xmlReader.XmlResolver = null;

				this.Do(xmlReader, null, ref read_count, ref add_count);
			}
			catch(XmlException xe)
			{
				// структура данных неправильная
				string msg = string.Format("Ошибка в структуре xml-строки - {0}", xe.Message);  
				// For malformed XML, an error message is sent, followed by the finish message with
				// the counts reached so far. Exceptions other than XmlException propagate without
				// a finish message.
				ProcessProgress_Error(process_length,process_length,new StringMessageBuilder(msg));
				// Пауза, 'финиш'
				ProcessProgress_Finish(process_length,process_length,CreateFinishMessage(read_count, add_count));
			}
			finally
			{
				if (xmlReader != null) xmlReader.Close();
				if (txt != null) txt.Close();
			}
		}
	} //end of class ImporterFromXMLString
	
	
	//
	/// <summary>
	/// Summary description for ImportFromXMLFile.
	/// </summary>
	public class ImporterFromXMLFile : ImportFromXMLBase
	{
		public ImporterFromXMLFile(IHome home, string fname)
			: base(home, fname)
		{}
		public ImporterFromXMLFile(IHome home, string fname, bool WriteAbsolutePathForFile)
			: base(home, fname,WriteAbsolutePathForFile)
		{}

		public override void Do()
		{           
			// Reader вычитки ХМЛ
			StreamReader sr = null;
			XmlTextReader xmlReader = null;
			// Стрима, не по форме - для отслеживания хода вычитывания файла
			Stream stream = null;
			
			int read_count = 0;
			int add_count = 0;

			try
			{
				// The file is read with Encoding.Default.
				sr = new StreamReader(m_FileName,Encoding.Default);
				xmlReader = new XmlTextReader(sr);
				xmlReader.XmlResolver = null;
				// The base stream's position is the progress measure. Because the readers buffer
				// ahead, it moves in buffer-sized steps and runs ahead of the element being
				// processed.
				stream = sr.BaseStream;
				// количество просматриваемых данных (необходимо для пока-трубки)
				process_length = stream.Length;

				this.Do(xmlReader, stream, ref read_count, ref add_count);
			}
			catch(XmlException xe)
			{
				// структура данных неправильная
				string msg = string.Format("Ошибка в структуре xml-файла (возможно он испорчен) - {0}", xe.Message);  
				ProcessProgress_Error(process_length,process_length,new StringMessageBuilder(msg));
				// Пауза, 'финиш'
				ProcessProgress_Finish(process_length,process_length,CreateFinishMessage(read_count, add_count));
			}
			finally
			{
				if (xmlReader != null) xmlReader.Close();
				if (sr != null) sr.Close();
			}
		}
	} //end of class ImportFromXMLFile
}
