/*
 * Sends the XML export of ExporterToXMLWriter to a named file. Do opens an indented XmlTextWriter
 * on the file, puts it into the inherited m_XmlWriter field, and runs the base export, which
 * writes the root element and every subject. It then flushes and closes the file. The start
 * message is borrowed from AbstractExporterToFileBase so that it names the target file, shown as a
 * full path or a bare name depending on WriteAbsolutePathForFile.
 */
using System.Xml;
using System.Collections;

using GALRIRIX.Common;

using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects
{
    /// <summary>
    /// Summary description for ExporterToXMLFile.
    /// </summary>
    public class ExporterToXMLFile : ExporterToXMLWriter
    {
        private string m_FileName;
        
        /// <summary>
        /// Включить/выключить запись абсолютного пути для импортируемого файла в служебном сообщении об импорте
        /// </summary>
        public bool WriteAbsolutePathForFile = true;

        // Конструкторы
        public ExporterToXMLFile(IEnumerable Subjects, int Count, string fname) : base(Subjects,Count)
        {
            m_FileName = fname;
        }
        public ExporterToXMLFile(IList Subjects, string fname) : base(Subjects)
        {
            m_FileName = fname;
        }
        public ExporterToXMLFile(IHome home, string fname) : base(home)
        {
            m_FileName = fname;
        }
        public ExporterToXMLFile(IHome home, string fname, bool WriteAbsolutePathForFile) : base(home)
        {
            m_FileName = fname;
            this.WriteAbsolutePathForFile = WriteAbsolutePathForFile;
        }

        public override void Do()
        {
            // Creates or overwrites the file, using Encoding.Default.
            XmlTextWriter xmlWriter = new XmlTextWriter(m_FileName,System.Text.Encoding.Default);
            try
            {
                xmlWriter.Formatting = Formatting.Indented;
                // base.Do writes only through m_XmlWriter, so the field must be set before the
                // call. It is cleared in finally so that the instance does not keep a reference to
                // the closed writer.
                m_XmlWriter = xmlWriter;
                base.Do();
            }
            finally
            {
                    m_XmlWriter = null;
                    xmlWriter.Flush();
                    xmlWriter.Close();
            }
        }

        /// <summary>
        /// The class derives from ExporterToXMLWriter, not from AbstractExporterToFileBase, so it
        /// reuses that class's public nested StartMessageBuilder. This puts the count and the file
        /// name in the start message.
        /// </summary>
        protected override IMessageBuilder CreateStartMessage()
        {
                return new AbstractExporterToFileBase.StartMessageBuilder(m_Count,m_FileName,WriteAbsolutePathForFile);
        }

    }
}
