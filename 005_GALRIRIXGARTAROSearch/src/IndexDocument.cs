using System;
using System.IO;
using Lucene.Net.Index;
using System.Collections;
using log4net;

namespace GALRIRIX.GARTARO.Search
{
    /// <summary>
    /// Описывает элемент индекса
    /// </summary>
    public abstract class IndexDocument
    {
        /// <summary>
        /// Each item keeps the writer and snapshot only for the length of its Index call, as set by
        /// FileIndexer.
        /// </summary>
        protected ILog _log = LogManager.GetLogger(typeof(IndexDocument));
        protected bool _isTestLog = false;
        protected Hashtable _docs;
        protected IndexWriter _writer;
        /// <summary>
        /// Директория к которой относится файл
        /// </summary>
        public DirectoryIndex DirRoot { get; protected set; }
        /// <summary>
        /// Путь к файлу
        /// </summary>
        public string Path { get; protected set; }
        /// <summary>
        /// Путь относительный DirRoot
        /// </summary>
        public string RelativePath { get; protected set; }

        protected abstract void DoIndex(DirectoryIndex _dirRoot, string _path);

        protected IndexDocument(DirectoryIndex dirRoot, string path)
        {
            DirRoot = dirRoot;
            Path = path;
            // Lower-cased so it matches the PathLower keys taken from the index, whatever the case
            // on disk.
            RelativePath = GetRelativePath(Path, DirRoot.Path).ToLower();
        }

        /// <summary>
        /// Добавляет элемент в индекс
        /// </summary>
        /// <param name="writer"></param>
        /// <returns></returns>
        public void Index(IndexWriter writer, Hashtable docs, bool isTestLog)
        {
            // Access and path errors for one item are swallowed so the rest of the pass goes on.
            try
            {
                _writer = writer;                
                _docs = docs;
                _isTestLog = isTestLog;
                DoIndex(DirRoot, Path);
            }
            catch (UnauthorizedAccessException) { }
            catch (DirectoryNotFoundException) { }
            catch (FileNotFoundException) { }
            catch (PathTooLongException) { }
            catch (Exception err)
            {
                _log.ErrorFormat("Ошибка при индексировании {0}\r\n{1}", Path, err.ToString());
            }
        }

        protected virtual void AddIndex(DocumentBase doc)
        {
            _writer.AddDocument(doc.Document);
        }

        /// <summary>
        /// Возвращает признак, что такого элемента нет в индексе
        /// </summary>
        /// <param name="doc"></param>
        /// <returns></returns>
        protected bool IsNew(DocumentBase doc)
        {
            return !_docs.Contains(doc.PathLower);
        }

        /// <summary>
        /// Возвращает путь относительный указанной директории
        /// </summary>
        /// <param name="file"></param>
        /// <param name="dir"></param>
        /// <returns></returns>
        protected string GetRelativePath(string file, string dir)
        {
            // Replace removes every copy of dir, not just the prefix; for example a root of C:\A
            // with C:\A\Docs\a.txt gives Docs\a.txt after the backslashes are trimmed.
            string str = file.Replace(dir, "");
            return str.Trim(new char[] { '\\' });
        }

        protected void Log(string txt)
        {
            if (_isTestLog) _log.Info(txt);
        }
    }
}
