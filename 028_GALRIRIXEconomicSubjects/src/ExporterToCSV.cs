/*
 * Writes subjects to a semicolon-separated text file in Encoding.Default. It first writes a
 * four-column header row, then one row per ISubject through SubjectUtil.WriteToCsv, and reports
 * progress after each row. The progress loop can be stopped early by the host process.
 */
using System.Collections;
using System.Text;

using GALRIRIX.Common;
using System.IO;

namespace GALRIRIX.Economic.Subjects
{
	/// <summary>
	/// Summary description for ExporterToCSV.
	/// </summary>
	public class ExporterToCSV : AbstractExporterToFileBase
        {
		private const string csv_sep = ";";

		// Конструкторы
		public ExporterToCSV(IEnumerable Subjects, int Count, string fname) : base(Subjects,Count,fname)
		{}
		public ExporterToCSV(IList Subjects, string fname) : base(Subjects,fname)
		{}
		public ExporterToCSV(IHome home, string fname) : base(home,fname)
		{}
		public ExporterToCSV(IHome home, string fname, bool WriteAbsolutePathForFile) : base(home,fname,WriteAbsolutePathForFile)
		{}
		
		private void WriteHeader(TextWriter writer)
		{
			writer.Write("Краткое наименование K_NAME");    writer.Write(csv_sep);
			writer.Write("Почтовый индекс (юрид) INDEX");   writer.Write(csv_sep);
			writer.Write("Адрес (юрид) ADRESS");            writer.Write(csv_sep);
			writer .WriteLine("Email");
		}
		
		public override void Do()
		{
			// The append argument is false, so an existing file is overwritten. The finally block
			// closes the writer even after an early stop or an exception.
			TextWriter writer = new StreamWriter(m_FileName,false,Encoding.Default);
			try
			{
				WriteHeader(writer);
				
				// Пауза, 'старт'
				ProcessProgress_Start(m_Count,CreateStartMessage());
	
				int num = 1;
				// num counts every element, including those that are not ISubject, so each message
				// number is the element's position in the collection. Example: if the second
				// element is skipped, the third is still reported as 3. When
				// ProcessProgress_DoStop returns true, the return skips the finish message, but
				// the writer is still closed.
				foreach(object o in m_Subjects)
				{
					ISubject un = o as ISubject;
					if (un != null)
					{
						SubjectUtil.WriteToCsv(writer,un,csv_sep);
						// Пауза, 'продолжаем'
						if (ProcessProgress_DoStop(m_Count,num,CreateInfoMessage(un,num)))
							return;
					}
					num ++;
				}
				// Пауза, 'финиш'
				ProcessProgress_Finish(m_Count,m_Count,CreateFinishMessage());
			}
			finally
			{
				writer.Close();
			}
		}

        }
}
