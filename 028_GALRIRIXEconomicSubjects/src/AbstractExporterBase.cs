/*
 * Exports a collection of subjects as a long-running process that reports progress. Subclasses
 * implement Do: they walk m_Subjects, write each ISubject, and report progress with the message
 * builders created here. Those builders give the start text (count plus the word
 * Russian_numeral.objects.numeral returns for it), one line per item and a fixed finish text. Each
 * constructor fills the same two fields: the items and a count used as the progress total.
 * CreateStartMessage is virtual so that file-based exporters can add the file name to the start
 * text.
 */
using System.Collections;

using GALRIRIX.Common;

namespace GALRIRIX.Economic.Subjects
{
	/// <summary>
	/// Summary description for AbstractExporterBase.
	/// </summary>
	public abstract class AbstractExporterBase : LongProcess
        {
                /// <summary>
                /// Единственный метод 'Выполнить экспорт' нужно переписать, используя члены m_Subjects и m_Count 
                /// в случае экспорта, когда просто увеличивается общий текст
                /// или AbstractExporterToFileBase в случае экспорта в файл
                /// </summary>
                public abstract override void Do();

                /// <summary>
                /// Subclasses read these in Do. m_Count is the progress total and the number shown
                /// in the start message. With the IEnumerable constructor the caller supplies it,
                /// and nothing checks it against the number of items actually enumerated.
                /// </summary>
                protected IEnumerable m_Subjects;
                protected int m_Count;

                /// <summary>
                /// Конструктор
                /// </summary>
                public AbstractExporterBase(IEnumerable Subjects, int Count)
                {
                        m_Subjects = Subjects;
                        m_Count = Count;
                }
                /// <summary>
                /// Конструктор
                /// </summary>
                public AbstractExporterBase(IList Subjects)
                {
                        m_Subjects = Subjects;
                        m_Count = Subjects.Count;
                }
                /// <summary>
                /// Конструктор
                /// </summary>
                public AbstractExporterBase(IHome home)
                {
                        // Exports every item in the home's EconomicItems list. The count is read
                        // once here, so items added later change what is enumerated but not the
                        // progress total.
                        IList Subjects = home.EconomicItems;
                        m_Subjects = Subjects;
                        m_Count = Subjects.Count;
                }

                protected
                IMessageBuilder CreateInfoMessage(ISubject em, int num)
                {
                        return new InfoMessageBuilder(em,num);
                }

                /// <summary>
                /// The text is built only when MessageText is read. For example, num 3 gives "3 :
                /// &lt;" followed by SubjectUtil.NameForList of the subject and "&gt;".
                /// </summary>
                private class InfoMessageBuilder : IMessageBuilder
                {
                        private ISubject m_Subject;
                        private int m_Num;

                        public InfoMessageBuilder(ISubject em, int num)
                        {
                                m_Subject = em;  
                                m_Num = num;
                        }
                        public string MessageText
                        {
                                get { return string.Format("{0} : <{1}>",m_Num, SubjectUtil.NameForList(m_Subject)); }
                        }
                }
                protected IMessageBuilder CreateFinishMessage()
                {
                        return new FinishMessageBuilder();
                }

                private class FinishMessageBuilder : IMessageBuilder
                {
                        public string MessageText
                        {
                                get { return "Экспортировано всё"; }
                        }
                }

                private class StartMessageBuilder : IMessageBuilder
                {
                        private int m_count;

                        public StartMessageBuilder(int count)
                        {
                                m_count = count;
                        }

                        public string MessageText
                        {
                                get { return string.Format("Начинаю экспорт ({0} {1})",m_count,Russian_numeral.objects.numeral(m_count)); }
                        }
                }

                /// <summary>
                /// The base version passes only m_Count. File exporters override it to build a
                /// start message that also names the target file.
                /// </summary>
                protected virtual IMessageBuilder CreateStartMessage()
                {
                        return new StartMessageBuilder(m_Count);
                }

	}
}
