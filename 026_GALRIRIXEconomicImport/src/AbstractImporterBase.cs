/*
 * Provides the shared base for importers: each subclass implements Do as a long-running process
 * and reports its progress through message builders created here. The start message is virtual, so
 * the file and item importers replace it. The finish message is not virtual and keeps one form. A
 * message object stores only its numbers and formats its text each time MessageText is read.
 */
using System;
using System.Collections;

using GALRIRIX.Common;
using System.Windows.Forms;


namespace GALRIRIX.Economic.Import
{
    public abstract class AbstractImporterBase : LongProcess
    {
        /// <summary>
        /// Subclasses pass duplicate conflicts to this resolver; ImporterFromEconomicItem calls
        /// SafeRegisterConflict on it.
        /// </summary>
        public IImporterResolve ImporterResolve;
        /// <summary>
        /// Starts empty for every importer.
        /// </summary>
        public ArrayList m_Conflicts;
        public AbstractImporterBase(IImporterResolve importer_resolve)
            : base()
        {
            m_Conflicts = new ArrayList();
            ImporterResolve = importer_resolve;
        }
        public override abstract void Do();
        public bool WriteImportSourceToNote = true;
        public string m_UseBlocker = string.Empty;

        protected virtual IMessageBuilder CreateStartMessage(long length)
        {
            return new Message(length);
        }
        protected IMessageBuilder CreateFinishMessage(int read_count, int add_count)
        {
            return new FinishMessage(read_count, add_count);
        }

        /// <summary>
        /// Default start text: reports the byte length given to CreateStartMessage.
        /// </summary>
        private class Message : IMessageBuilder
        {
            private long _length;
            public Message(long length)
            {
                _length = length;
            }
            public string MessageText
            {
                get
                {
                    return String.Format(
                        "Начинается чтение ({0} байт).", _length);
                }
            }
        }

        /// <summary>
        /// Finish text: the read count, the noun form Russian_numeral gives for that count, and the
        /// added count.
        /// </summary>
        private class FinishMessage : IMessageBuilder
        {
            private int _read_count;
            private int _add_count;
            public FinishMessage(int read_count , int add_count)
            {
                _read_count = read_count;
                _add_count = add_count;
            }
            public string MessageText
            {
                get
                {
                    return String.Format("Прочитано {0} {1}, {2} добавлено, чтение закончено."
                        , _read_count
                        , Common.Russian_numeral.objects.numeral(_read_count)
                        , _add_count
                        );
                }
            }
        }
    
    }
}
