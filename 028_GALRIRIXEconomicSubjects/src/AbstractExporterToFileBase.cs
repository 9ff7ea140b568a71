using System.Collections;

using GALRIRIX.Common;
using System.IO;

namespace GALRIRIX.Economic.Subjects
{
	/// <summary>
	/// Summary description for AbstractExporterToFileBase.
	/// </summary>
	public abstract class AbstractExporterToFileBase : AbstractExporterBase
        {
                /// <summary>
                /// Единственный метод 'Выполнить экспорт' нужно переписать, используя члены m_Subjects,
                /// m_Count и m_FileName для экспорта в файл
                /// </summary>
                public abstract override void Do();

                protected string m_FileName;

                /// <summary>
                /// Включить/выключить запись абсолютного пути для импортируемого файла в служебном сообщении об импорте
                /// </summary>
                public bool WriteAbsolutePathForFile = true;

		/// <summary>
		/// Конструктор
		/// </summary>
		public AbstractExporterToFileBase(IEnumerable Subjects, int Count, string fname) : base(Subjects,Count)
		{
			m_FileName = fname;
		}
		/// <summary>
		/// Конструктор
		/// </summary>
		public AbstractExporterToFileBase(IList Subjects, string fname) : base(Subjects)
		{
			m_FileName = fname;
		}
		/// <summary>
		/// Конструктор
		/// </summary>
		public AbstractExporterToFileBase(IHome home, string fname) : base(home)
		{
			m_FileName = fname;
		}
		/// <summary>
		/// Конструктор
		/// </summary>
		public AbstractExporterToFileBase(IHome home, string fname, bool WriteAbsolutePathForFile) : base(home)
		{
			m_FileName = fname;
			this.WriteAbsolutePathForFile = WriteAbsolutePathForFile;
		}
		
		/// <summary>
		/// Replaces the base start message so the text also names the target file.
		/// </summary>
		protected override IMessageBuilder CreateStartMessage()
		{
			return new StartMessageBuilder(m_Count,m_FileName,WriteAbsolutePathForFile);
		}
		
		public class StartMessageBuilder : IMessageBuilder
		{
			private int m_count;
			private string m_fname;
			private bool WriteAbsolutePathForFile;
			
			public StartMessageBuilder(int count, string fname, bool WriteAbsolutePathForFile)
			{
				m_count = count;
				m_fname = fname;
				this.WriteAbsolutePathForFile = WriteAbsolutePathForFile;
			}
			
			public string MessageText
			{
				get
				{
					// Shows only the file name when WriteAbsolutePathForFile is false, e.g.
					// "C:\data\out.csv" becomes "out.csv".
					string fname = WriteAbsolutePathForFile ? m_fname : Path.GetFileName(m_fname);
					return string.Format("Начинаю экспорт ({0} {1}) в файл\r\n \"{2}\"",m_count,Russian_numeral.objects.numeral(m_count),fname); 
				}
			}
		}

        }
}
