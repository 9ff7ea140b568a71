/*
 * Runs a background job that brings a Lucene full-text index on disk in line with the files and
 * folders found under a set of root directories. OnDoWork calls RunIndex, which opens the index
 * store and collects candidates from each root's subfolders whose names match the three patterns.
 * It then deletes index entries whose path is no longer among the candidates, and passes each
 * candidate to IndexDocument.Index with a table of the entries that remain. The writer and store
 * live in fields shared by RunIndex, RemoveDeletedDocs, GetHash and CloseIndex, and RunIndex
 * reaches CloseIndex through its finally block even when it returns early on cancellation or a
 * lock.
 */
using System;

using Lucene.Net.Analysis;
using Lucene.Net.Analysis.RU;
using Lucene.Net.Index;
using Lucene.Net.Store;
using System.ComponentModel;
using System.IO;
using System.Collections.Generic;
using System.Collections;
using log4net;

namespace GALRIRIX.GARTARO.Search
{
    /// <summary>
    /// Индексирует файлы к папкам 
    /// </summary>
    public class FileIndexer : BackgroundWorker
    {
        #region Свойства
        /// <summary>
        /// Текущая директория полнотекстового индекса
        /// </summary>
        private DirectoryInfo _dirInfoFs;
        /// <summary>
        /// Список директорий для поиска и индексации
        /// </summary>
        private List<DirectoryIndex> _dirs;
        /// <summary>
        /// Анализатор
        /// </summary>
        public static Analyzer Analyzer = new RussianAnalyzer();
        /// <summary>
        /// Обработка для индексации
        /// </summary>
        private IndexWriter _fsWriter;
        /// <summary>
        /// Хранилище индексов
        /// </summary>
        private FSDirectory _fsDir;
        /// <summary>
        /// Необходимо ли логгировать
        /// </summary>
        private bool mIsTestLog = false;
        /// <summary>
        /// Switches LogInfo output on and is also handed to every IndexDocument.Index call, so it
        /// controls per-item logging too.
        /// </summary>
        public bool IsTestLog { get { return mIsTestLog; } set { mIsTestLog = value; } }

        #endregion

        protected ILog _log = LogManager.GetLogger(typeof(FileIndexer));

        /// <summary>
        /// dirIndex is the index folder. The list of roots is kept by reference, so changes the
        /// caller makes before the job runs are seen by GetAll. Progress reporting must be enabled
        /// here, because ReportProgress throws otherwise.
        /// </summary>
        public FileIndexer(string dirIndex, List<DirectoryIndex> dirs)
        {
            WorkerReportsProgress = true;
            WorkerSupportsCancellation = true;

            _dirInfoFs = new DirectoryInfo(dirIndex);
            _dirs = dirs;
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            DateTime dt = DateTime.Now;
            // base.OnDoWork raises the DoWork event, so any subscribers run on the worker thread
            // before indexing starts.
            base.OnDoWork(e);

            _log.Debug("Start indexing");
            ReportProgress(0);

            if (CancellationPending) return;
            RunIndex();
            // Reported whenever RunIndex returns, including after an early exit on cancellation, a
            // lock or an error.
            ReportProgress(100);

            _log.DebugFormat("create index for files: {0}", (DateTime.Now - dt));
        }

        /// <summary>
        /// Закрывает поток записи в индекс
        /// </summary>
        private void CloseIndex()
        {
            try
            {
                // Optimize merges segments before Commit and Close persist and release the writer.
                if (_fsWriter != null)
                {
                    _log.Debug("Оптимизация");
                    _fsWriter.Optimize();
                    _fsWriter.Commit();
                    _fsWriter.Close();
                }
                if (_fsDir != null && _fsDir.isOpen_ForNUnit) _fsDir.Close();
                // The fields are cleared so that a later RunIndex opens a fresh store and writer
                // instead of reusing closed ones.
                _fsWriter = null;
                _fsDir = null;
            }
            catch (Exception ex)
            {
                // A failure while closing is logged and not rethrown. GC.Collect in finally runs
                // in every case.
                _log.Error("Ошибка при закрытии индексации", ex);
            }
            finally
            {
                GC.Collect();
            }
        }

        public void RunIndex()
        {
            try
            {
                LogInfo(string.Format("Индексы записываем в директорию {0}", _dirInfoFs.Name));
                // The store must be open before IsLocked, which reports false while _fsDir is
                // null.
                _fsDir = FSDirectory.Open(_dirInfoFs);
                
                // The lock is checked again before each later step, since another writer can take
                // it during the slow disk scan.
                if (IsLocked()) return;

                // GetAll returns null if cancellation arrives mid-scan. The CancellationPending
                // check just below then returns before the list is used.
                var files = GetAll();

                if (CancellationPending) return;                
                if (IsLocked()) return;

                // Deletions go through a reader that is disposed inside RemoveDeletedDocs, before
                // the IndexWriter below is created.
                RemoveDeletedDocs(files);

                if (CancellationPending) return;
                if (IsLocked()) return;
                // A new index is created only when the index folder did not exist; otherwise the
                // writer appends to the existing one.
                _fsWriter = new IndexWriter(_fsDir, Analyzer, !_dirInfoFs.Exists, IndexWriter.MaxFieldLength.LIMITED);                
                
                // Read after the deletions, so the table holds only the entries that survived.
                // Items use it to decide between add, reindex and skip.
                var hash = GetHash(true);
                if (CancellationPending) return;
                
                var i = 0;
                var count = files.Count;
                // Items are consumed from the front and removed once indexed. With count 4, the
                // reports are 0, 25, 50 and 75, and the final 100 comes from OnDoWork. With count
                // 0 the loop never runs, so there is no division by zero.
                while (files.Count > 0)
                {
                    if (CancellationPending) return;
                    var file = files[0];
                    file.Index(_fsWriter, hash, IsTestLog);
                    
                    files.Remove(file);
                    file = null;
                   
                    ReportProgress((int)((double)i * 100 / count));
                    
                    i++;
                }
            }
            catch (Exception ex)
            {
                _log.Error(ex);
            }
            finally
            {
                CloseIndex();
            }
        }

        /// <summary>
        /// Возвращает признак, что хранилище индексов заблокировано
        /// </summary>
        /// <returns></returns>
        private bool IsLocked()
        {
            // IndexWriter.IsLocked tests whether the store's write lock is currently held.
            bool locked = _fsDir != null && IndexWriter.IsLocked(_fsDir);
            if (locked) _log.Info("LOCKED FS");
            return locked;
        }

        private void RemoveDeletedDocs(List<IndexDocument> items)
        {
            // Nothing can be pruned when the index folder does not exist.
            if (!_dirInfoFs.Exists) return;

            using (DirectoryIndexReader reader = new DirectoryIndexReader(_fsDir, false))
            {
                var aData = GetList(reader, false);

                // Used as a set of the candidates' lowercased relative paths. The Contains check
                // skips duplicates, because Hashtable.Add throws on a repeated key.
                Hashtable hash = new Hashtable();
                foreach (var item in items)                
                    if (!hash.Contains(item.RelativePath))
                        hash.Add(item.RelativePath, null);

                foreach (var doc in aData)
                    if (!hash.Contains(doc.PathLower))
                    {
                        if (CancellationPending) return;
                        LogInfo(string.Format("Удаляем документ из индекса {0}, т.к. нет на диске", doc.Name));
                        // The entry is removed by an exact match on its stored "path" value
                        // (doc.Path), not the lowercased form used for the comparison.
                        reader.IndexReader.DeleteDocuments(new Term("path", doc.Path));
                    }
            }
        }

        /// <summary>
        /// Возвращает полный список директорий и файлов в их
        /// </summary>
        /// <returns></returns>
        private List<IndexDocument> GetAll()
        {
            List<IndexDocument> items = new List<IndexDocument>();

            Hashtable hashDirs = new Hashtable();
            Hashtable hashFiles = new Hashtable();

            foreach (var dir in _dirs)
            {
                // Both tables get a key for each root path scanned. A root listed more than once,
                // for example under two groups, reuses the lists built the first time.
                if (!hashDirs.Contains(dir.Path) && !hashFiles.Contains(dir.Path))
                {
                    List<string> dirs = new List<string>();
                    // Only the root's immediate subfolders are matched against the patterns. Each
                    // matching folder is added itself and then walked fully by the recursive
                    // overload.
                    dirs.AddRange(System.IO.Directory.GetDirectories(dir.Path, "*Документы*"));
                    dirs.AddRange(System.IO.Directory.GetDirectories(dir.Path, "*Шаблоны*"));
                    dirs.AddRange(System.IO.Directory.GetDirectories(dir.Path, "*Вложения*"));

                    List<string> allDirs = new List<string>();
                    List<string> allFiles = new List<string>();
                    foreach (var dirPath in dirs)
                    {
                        allDirs.Add(dirPath);
                        GetAll(allDirs, allFiles, dirPath);
                        if (CancellationPending) return null;
                    }

                    hashDirs.Add(dir.Path, allDirs);
                    hashFiles.Add(dir.Path, allFiles);
                }
                
                // IsFile is true only for the Documents group. Such a root yields one IndexFile
                // per file, while any other group yields one IndexFolder per folder, including the
                // matched ones.
                if (dir.IsFile)
                {
                    foreach (var file in (List<string>)hashFiles[dir.Path])
                        items.Add(new IndexFile(dir, file));
                }
                else
                {
                    foreach (var file in (List<string>)hashDirs[dir.Path])
                        items.Add(new IndexFolder(dir, file));
                }
            }

            return items;
        }

        /// <summary>
        /// Возвращает полный список директорий и файлов в них
        /// </summary>
        /// <param name="dirs"></param>
        /// <param name="files"></param>
        /// <param name="dir"></param>
        private void GetAll(List<string> dirs, List<string> files, string dir)
        {
            // Walks depth-first: it adds this folder's files, then all its immediate subfolders,
            // then recurses into each of them. A missing, inaccessible or over-long path silently
            // drops only that branch, because each recursive call has its own catch. Any other
            // error is logged.
            try
            {
                if (CancellationPending) return;
                
                string[] filesTemp = System.IO.Directory.GetFiles(dir);
                for (int i = 0; i < filesTemp.Length; i++)
                {
                    string file = filesTemp[i];
                    files.Add(file);
                }

                var tempDirs = System.IO.Directory.GetDirectories(dir);
                
                filesTemp = tempDirs;
                for (int i = 0; i < filesTemp.Length; i++)
                {
                    string file = filesTemp[i];
                    dirs.Add(file);
                }
                               
                filesTemp = tempDirs;
                for (int i = 0; i < filesTemp.Length; i++)
                {
                    string file = filesTemp[i];
                    GetAll(dirs, files, file);
                }               
            }
            catch (UnauthorizedAccessException) { }
            catch (DirectoryNotFoundException) { }
            catch (FileNotFoundException) { }
            catch (PathTooLongException) { }
            catch (Exception err)
            {
                _log.Error(err);
            }
        }

        /// <summary>
        /// Возвращает список элементов
        /// </summary>
        /// <param name="reader"></param>
        /// <param name="loadFields">прочитать подробно</param>
        /// <returns></returns>
        private List<DocumentBase> GetList(DirectoryIndexReader reader, bool loadFields)
        {
            List<DocumentBase> lstResult = new List<DocumentBase>();

            // Walks every document slot from 0 to MaxDoc - 1 and wraps each stored document, with
            // score 0.
            for (int i = 0; i < reader.MaxDoc; i++)
                lstResult.Add(DocumentBase.Create(reader.GetDocument(i), loadFields, 0));

            return lstResult;
        }

        /// <summary>
        /// Возвращает список элементов в виде Hash-таблицы
        /// </summary>
        /// <param name="loadFields">прочитать подробно</param>
        /// <returns></returns>
        private Hashtable GetHash(bool loadFields)
        {
            // Returns an empty table when the index folder is absent, so every item then counts as
            // new.
            Hashtable result = new Hashtable();
            if (!_dirInfoFs.Exists) return result;

            using (DirectoryIndexReader reader = new DirectoryIndexReader(_fsDir, false))
            {
                var aData = GetList(reader, loadFields);

                foreach (var doc in aData)
                    if (!result.Contains(doc.PathLower))
                        result.Add(doc.PathLower, doc);
                return result;
            }
        }

        private void LogInfo(string txt)
        {
            // Informational messages are written only when IsTestLog is set.
            if (IsTestLog) _log.Info(txt);
        }
    }
}
