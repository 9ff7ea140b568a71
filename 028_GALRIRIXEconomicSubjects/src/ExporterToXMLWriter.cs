/*
 * Writes subjects as XML to an XmlWriter supplied from outside. Do writes the XML declaration and
 * an EconomicMembers root element, then hands each ISubject to SubjectUtil.WriteToXml, reporting
 * progress after each one. It closes only the root element and leaves the writer open for the
 * caller or a subclass. WriteToXMLString wraps this process to return the XML as a string.
 */
using System.IO;
using System.Xml;
using System.Collections;

using GALRIRIX.Common;

using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects
{
    /// <summary>
    /// Summary description for ExporterToXMLWriter.
    /// </summary>
    public class ExporterToXMLWriter : AbstractExporterBase
    {
        // Помимо членов базового класса :
        protected XmlWriter m_XmlWriter = null;


        // Конструкторы
        public ExporterToXMLWriter(IEnumerable Subjects, int Count) : base(Subjects,Count)
        {}
        /// <summary>
        /// These constructors leave m_XmlWriter null, so it must be assigned before Do runs;
        /// ExporterToXMLFile does this. Only the constructor that takes an XmlWriter sets it
        /// directly.
        /// </summary>
        public ExporterToXMLWriter(IList Subjects) : base(Subjects)
        {}
        public ExporterToXMLWriter(IHome home) : base(home)
        {}

        public ExporterToXMLWriter(IList Subjects, XmlWriter writer) : base(Subjects)
        {
                m_XmlWriter = writer;
        }

        /// <summary>
        /// Записать в строку содержимого переданной коллекции в формат XML (при задании формата явно)
        /// Например : string s = ExporterToXMLWriter.WriteToXMLString(coll);
        /// </summary>
        public static
        string WriteToXMLString(IList Subjects)
        {
                // Usage: string s = ExporterToXMLWriter.WriteToXMLString(list). The XML goes to an
                // in-memory StringWriter through an indented XmlTextWriter, and its accumulated
                // text is returned.
                System.IO.StringWriter sw = new System.IO.StringWriter();
                XmlTextWriter xw = new XmlTextWriter(sw);
                xw.Formatting = Formatting.Indented;
                
                new ExporterToXMLWriter(Subjects,xw).Do();
                
                return sw.ToString();
        }

        public override void Do()
        {
                try
                {
                        // Every subject is written as a child of a single EconomicMembers root
                        // element.
                        m_XmlWriter.WriteStartDocument();
                        m_XmlWriter.WriteStartElement("EconomicMembers");

                        // Пауза, 'старт'
                        ProcessProgress_Start(m_Count,CreateStartMessage());

                        int num = 1;
                        // num advances for non-subject elements too, so message numbers match
                        // positions in the collection. A stop request returns at once, skipping
                        // the finish message.
                        foreach(object o in m_Subjects)
                        {
                                ISubject un = o as ISubject;
                                if (un != null)
                                {
                                        SubjectUtil.WriteToXml(m_XmlWriter,un);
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
                        // Runs even after an early stop or an exception, so the root element is
                        // always closed. WriteFullEndElement writes an explicit closing tag, so an
                        // empty export becomes <EconomicMembers></EconomicMembers>.
                        m_XmlWriter.WriteFullEndElement();

                        // Закрывать не нужно, т.к. предполагается в дальнейшем снова писать в этот файл
                }
        }
    }
}
