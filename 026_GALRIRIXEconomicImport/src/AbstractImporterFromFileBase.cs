/*
 * Extends the importer base for file sources. It stores the file name and overrides the start
 * message so that the message names the file as well as the byte length. WriteAbsolutePathForFile
 * chooses between the full stored path and just its last segment.
 */
using System;
using System.IO;
using GALRIRIX.Common;


namespace GALRIRIX.Economic.Import
{
    public abstract class AbstractImporterFromFileBase : AbstractImporterBase
    {
        protected string m_FileName;
        public AbstractImporterFromFileBase(IImporterResolve importer_resolve, string fname)
            : base(importer_resolve)
        {
            m_FileName = fname;
        }
        public override abstract void Do();
        /// <summary>
        /// The field initializer runs before either constructor body, so the three-argument
        /// constructor can override this default of true.
        /// </summary>
        public bool WriteAbsolutePathForFile = true;

        public AbstractImporterFromFileBase(IImporterResolve importer_resolve, string fname, bool WriteAbsolutePathForFile)
            : base(importer_resolve)
        {
            m_FileName = fname;
            this.WriteAbsolutePathForFile = WriteAbsolutePathForFile;
        }
        protected override IMessageBuilder CreateStartMessage(long length)
        {
            return new Message(length, m_FileName, WriteAbsolutePathForFile);
        }

        private class Message : IMessageBuilder
        {
            private long _length;
            string _fname;
            bool _absolute;
            public Message(long length , string fname , bool WriteAbsolutePathForFile)
            {
                _length = length;
                _fname = fname;
                _absolute = WriteAbsolutePathForFile;
            }
            public string MessageText
            {
                get
                {
                    // With false, Path.GetFileName keeps only the last segment, so
                    // "C:\data\in.csv" is shown as "in.csv".
                    string fname = _absolute ? _fname : Path.GetFileName(_fname);
                    return String.Format("Начинается чтение ({0} байт) из файла\r\n \"{1}\""
                            , _length , fname
                    );
                }
            }
        }

    }
}
