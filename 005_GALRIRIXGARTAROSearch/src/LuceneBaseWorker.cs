/*
 * Builds and maintains a Lucene full-text index of the application's records on a background
 * thread, turning each kind of row into a document with id, search, show and type fields. Callers
 * queue arguments with Run, and a second worker started by the constructor polls that queue once a
 * second, starting a run whenever this worker is idle. Each run opens the index folder and is
 * skipped if the folder is locked or the run is cancelled. Otherwise it creates an IndexWriter and
 * hands control to the subclass's Process, which reads the lazily loaded row tables and calls the
 * AddDocumentFor… and DeleteDocument helpers. Afterwards the index is optimized and committed
 * unless cancelled, then closed, and most cached tables are dropped so the next run reloads them.
 * An in-memory map keyed "type:id", built from the existing index, keeps a record from being
 * written twice.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using log4net;
using Lucene.Net.Analysis;
using Lucene.Net.Documents;
using Lucene.Net.Index;
using Lucene.Net.QueryParsers;
using Lucene.Net.Search;
using Lucene.Net.Store;
using Lucene.Net.Util;
using Allocation = GALRIRIX.GARTARO.Data.AccountDS.AccountTransactionRow;
using Core = GALRIRIX.GARTARO.Data.DBCommon;
using Account = GALRIRIX.GARTARO.Data.AccountDS.AccountRow;
using Action = GALRIRIX.GARTARO.Data.ActionDS.ActionRow;
using ActionStatus = GALRIRIX.GARTARO.Data.ActionStatusDS.ActionStatusRow;
using MailAgreement = GALRIRIX.GARTARO.Data.MailAgreementDS.MailAgreementRow;
using AnalyticsRow = GALRIRIX.GARTARO.Data.AnalyticsQueryDS.AnalyticsQueryRow;
using ClaimRegistry = GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorClaimRow;
using Contact = GALRIRIX.GARTARO.Data.ContactDS.ContactRow;
using Document = Lucene.Net.Documents.Document;
using Finanaliz = GALRIRIX.GARTARO.Data.FinanalizDS.FinanalizRow;
using Item = GALRIRIX.GARTARO.Data.ItemListDS.ItemListRow;
using Deptor = GALRIRIX.GARTARO.Data.DeptorDS.DeptorRow;
using LetterIn = GALRIRIX.GARTARO.Data.MailDS.MailInRow;
using LetterOut = GALRIRIX.GARTARO.Data.MailOutDS.MailOutRow;
using Manager = GALRIRIX.GARTARO.Data.ManagerDS.ManagerRow;
using Order = GALRIRIX.GARTARO.Data.MailOrderDS.MailOrderRow;
using MailOther = GALRIRIX.GARTARO.Data.MailOtherDS.MailOtherRow;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Analytics.API;
using GALRIRIX.GARTARO.Data.BO;
using GALRIRIX.Common.DataMap;

namespace GALRIRIX.GARTARO.Search
{
    /// <summary>
    /// Subclasses implement Process to decide which rows to index or delete in a run. The helpers
    /// here that read or write the index assume they are called from inside Process, while _writer
    /// and _fsDir are open.
    /// </summary>
    public abstract class LuceneBaseWorker : BackgroundWorker
    {
        #region Поля
        #region Состояние
        /// <summary>
        /// Index folder given to the constructor. Whether it exists decides whether a run creates a
        /// new index or appends to the existing one.
        /// </summary>
        private readonly DirectoryInfo directory;
        private Guid userId = Guid.Empty;
        #endregion

        #region Очередь операций
        /// <summary>
        /// Second worker whose only job is to poll the parameters queue and start this worker. It
        /// keeps running until Stop cancels it.
        /// </summary>
        private readonly BackgroundWorker queueWorker = new BackgroundWorker();
        /// <summary>
        /// Arguments waiting for a run, one per call to Run; each becomes the
        /// DoWorkEventArgs.Argument of one run. The caller's thread and the polling thread both use
        /// it, so it is touched only under locker.
        /// </summary>
        private readonly Queue<object> parameters = new Queue<object>();
        private readonly object locker = new object();
        #endregion

        #region Объекты Lucene
        /// <summary>
        /// One static analyzer shared by every instance. It is used both to write documents and to
        /// parse the id phrase in DeleteDocument, and the two must tokenize alike or deletes would
        /// match nothing.
        /// </summary>
        public static readonly Analyzer Analyzer = new global::Lucene.Net.Analysis.RU.RussianAnalyzer();
        /// <summary>
        /// Set only between prepareIndex and closeIndex, which resets both to null, so outside a
        /// run they are null.
        /// </summary>
        protected FSDirectory _fsDir;
        protected IndexWriter _writer;
        #endregion

        #region Выборки
        protected ILog _log = LogManager.GetLogger(typeof(LuceneBaseWorker));

        /// <summary>
        /// Row tables are loaded on first read through the matching properties below and reused for
        /// the rest of the run, so repeated lookups during indexing do not query again.
        /// </summary>
        private GARTARO.Data.ContactDS.ContactDataTable contact = null;
        private GARTARO.Data.ManagerDS.ManagerDataTable manager = null;
        private GARTARO.Data.ManagerProcedureDS.ManagerProcedureDataTable managerProcedure = null;
        private GARTARO.Data.DeptorDS.DeptorDataTable deptor = null;
        private GARTARO.Data.ViewMngProcActionDS.ViewMngProcActionDataTable viewMngProcAction = null;
        private GARTARO.Data.DocumentGroupValuesDS.DocumentGroupValuesDataTable documentGroupValues = null;
        private GARTARO.Data.MailDS.MailInDataTable mailIn = null;
        private GARTARO.Data.MailOutDS.MailOutDataTable mailOut = null;
        private GARTARO.Data.CreditorRegistryDS.CreditorClaimDataTable creditorClaim = null;
        private GARTARO.Data.FinanalizDS.FinanalizDataTable finanaliz = null;
        private GARTARO.Data.MailOtherDS.MailOtherDataTable otherMail = null;
        private GARTARO.Data.AccountDS.AccountDataTable account = null;
        private GARTARO.Data.AccountDS.AccountTransactionDataTable accountTransaction = null;
        private GARTARO.Data.AssemblyDS.AssemblyTable assemblyDates = null;
        private GARTARO.Data.AnalyticsQueryDS.AnalyticsQueryDataTable analyticsQuery = null;

        /// <summary>
        /// Bank accounts grouped by deptor_id, built once from all account rows on the first read
        /// of DeptorAccounts.
        /// </summary>
        private Dictionary<Guid, List<GARTARO.Data.DeptorAccountDS.DeptorAccountRow>> deptorAccounts = null;

        /// <summary>
        /// Кэш документов
        /// </summary>
        private Dictionary<string, Document> documentCache = null;

        /// <summary>
        /// Количество созданных объектов в текущей сесии
        /// </summary>
        protected int newObjectsCount = 0;

        /// <summary>
        /// Список ключей удаляемых документов
        /// </summary>
        protected SortedList<string, Document> deleteDocs = new SortedList<string, Document>();
        #endregion
        #endregion

        #region Поля и константы индекса
        /// <summary>
        /// Индекс
        /// </summary>
        public static readonly string IdField = "id";

        /// <summary>
        /// Текст по которому производится поиск
        /// </summary>
        public static readonly string SearchField = "search";

        /// <summary>
        /// Текст для показа в результатах поиска
        /// </summary>
        public static readonly string ShowField = "show";

        /// <summary>
        /// Тип группы результата поиска
        /// </summary>
        public static readonly string TypeField = "type";
        #endregion

        /// <summary>
        /// Выборка контактов
        /// </summary>
        public GARTARO.Data.ContactDS.ContactDataTable Contact
        {
            get
            {
                // The null-coalescing assignment loads all contacts on the first read and keeps
                // them. Assigning null through the setter makes the next read load them again,
                // which clearBOData relies on between runs.
                return this.contact ?? (this.contact = ContactBO.GetAll("").Contact);
            }
            set
            {
                this.contact = value;
            }
        }

        /// <summary>
        /// Выборка управляющих
        /// </summary>
        public GARTARO.Data.ManagerDS.ManagerDataTable Manager
        {
            get
            {
                return this.manager ?? (this.manager = ManagerBO.GetAll().Manager);
            }
            set
            {
                this.manager = value;
            }
        }

        /// <summary>
        /// Выборка процедур
        /// </summary>
        public GARTARO.Data.ManagerProcedureDS.ManagerProcedureDataTable ManagerProcedure
        {
            get
            {
                return this.managerProcedure ?? (this.managerProcedure = ManagerProcedureBO.GetAll(true).ManagerProcedure);
            }
            set
            {
                this.managerProcedure = value;
            }
        }

        /// <summary>
        /// Выборка должников
        /// </summary>
        public GARTARO.Data.DeptorDS.DeptorDataTable Deptor
        {
            get
            {
                return this.deptor ?? (this.deptor = DeptorBO.GetAll(true).Deptor);
            }
            set
            {
                this.deptor = value;
            }
        }

        public Dictionary<Guid, List<GARTARO.Data.DeptorAccountDS.DeptorAccountRow>> DeptorAccounts
        {
            get
            {
                if (this.deptorAccounts == null)
                {
                    this.deptorAccounts = new Dictionary<Guid, List<GARTARO.Data.DeptorAccountDS.DeptorAccountRow>>();
                    // Groups every account row under its deptor: a deptor with three accounts gets
                    // a list of three. A deptor with none has no key at all, which is why callers
                    // test ContainsKey first.
                    foreach (var deptorAccountRow in DeptorAccountBO.GetAll().DeptorAccount)
                    {
                        if (!this.deptorAccounts.ContainsKey(deptorAccountRow.deptor_id)) this.deptorAccounts.Add(deptorAccountRow.deptor_id, new List<GARTARO.Data.DeptorAccountDS.DeptorAccountRow>());
                        this.deptorAccounts[deptorAccountRow.deptor_id].Add(deptorAccountRow);
                    }
                }
                return this.deptorAccounts;
            }
        }

        /// <summary>
        /// Выборка действий процедур
        /// </summary>
        public GARTARO.Data.ViewMngProcActionDS.ViewMngProcActionDataTable ViewMngProcAction
        {
            get
            {
                return this.viewMngProcAction ?? (this.viewMngProcAction = ViewMngProcActionBO.GetAll().ViewMngProcAction);
            }
            set
            {
                this.viewMngProcAction = value;
            }
        }

        /// <summary>
        /// Выборка документов
        /// </summary>
        public GARTARO.Data.DocumentGroupValuesDS.DocumentGroupValuesDataTable DocumentGroupValues
        {
            get
            {
                return this.documentGroupValues ?? (this.documentGroupValues = DocumentGroupValuesBO.GetTemplatesByCustomDoc(true, false).DocumentGroupValues);
            }
            set
            {
                this.documentGroupValues = value;
            }
        }
       
        /// <summary>
        /// Выборка входящей корреспонденции
        /// </summary>
        public GARTARO.Data.MailDS.MailInDataTable MailIn
        {
            get
            {
                return this.mailIn ?? (this.mailIn = MailBO.GetAll().MailIn);
            }
            set
            {
                this.mailIn = value;
            }
        }

        /// <summary>
        /// Выборка исходящей корреспонденции
        /// </summary>
        public GARTARO.Data.MailOutDS.MailOutDataTable MailOut
        {
            get
            {
                return this.mailOut ?? (this.mailOut = MailOutBO.GetAll().MailOut);
            }
            set
            {
                this.mailOut = value;
            }
        }

        /// <summary>
        /// Выборка реестра
        /// </summary>
        public GARTARO.Data.CreditorRegistryDS.CreditorClaimDataTable CreditorClaim
        {
            get
            {
                return this.creditorClaim ?? (this.creditorClaim = CreditorClaimBO.GetAllForSearch().CreditorClaim);
            }
            set
            {
                this.creditorClaim = value;
            }
        }

        /// <summary>
        /// Выборка финаналитики
        /// </summary>
        public GARTARO.Data.FinanalizDS.FinanalizDataTable Finanaliz
        {
            get
            {
                return this.finanaliz ?? (this.finanaliz = FinanalizBO.GetAll().Finanaliz);
            }
            set
            {
                this.finanaliz = value;
            }
        }

        /// <summary>
        /// Выборка "Прочих" писем
        /// </summary>
        public GARTARO.Data.MailOtherDS.MailOtherDataTable OtherMail
        {
            get
            {
                return this.otherMail ?? (this.otherMail = MailOtherBO.GetAllForSearch().MailOther);
            }
            set
            {
                this.otherMail = value;
            }
        }

        /// <summary>
        /// Выборка счетов
        /// </summary>
        public GARTARO.Data.AccountDS.AccountDataTable Account
        {
            get
            {
                return this.account ?? (this.account = AccountBO.GetAllForSearch().Account);
            }
            set
            {
                this.account = value;
            }
        }

        /// <summary>
        /// Выборка транзакций
        /// </summary>
        public GARTARO.Data.AccountDS.AccountTransactionDataTable AccountTransaction
        {
            get
            {
                return this.accountTransaction ?? (this.accountTransaction = AccountTransactionBO.GetAllTransactionForSearch().AccountTransaction);
            }
            set
            {
                this.accountTransaction = value;
            }
        }

        /// <summary>
        /// Выборка собраний
        /// </summary>
        public GARTARO.Data.AssemblyDS.AssemblyTable AssemblyDates
        {
            get
            {
                return this.assemblyDates ?? (this.assemblyDates = AssemblyBO.GetAll().Assembly);
            }
            set
            {
                this.assemblyDates = value;
            }
        }

        /// <summary>
        /// Linear search over all loaded procedure rows; returns null when no row has this id.
        /// </summary>
        private GARTARO.Data.ManagerProcedureDS.ManagerProcedureRow getManagerProcedureById(Guid id) {
            return this.ManagerProcedure.FirstOrDefault(manproc => manproc.manproc_id == id);
        }

        private string getManagerProcedureName(Guid id)
        {
            var manproc = getManagerProcedureById(id);
            // The empty string for an unknown procedure lets callers drop the suffix from their
            // show text. Otherwise, for p_shortname "A" and d_name "B" the result is "A: B", so an
            // item named "Box" shows as "Box (A: B)".
            return manproc == null ? string.Empty : string.Format("{0}: {1}", manproc.p_shortname, manproc.d_name);
        }

        /// <summary>
        /// Выборка аналитики
        /// </summary>
        public GARTARO.Data.AnalyticsQueryDS.AnalyticsQueryDataTable AnalyticsQuery
        {
            get
            {
                // Unlike the other tables, analytics queries are limited to those of the email
                // AnalyticsAPI returns as current, so the rows indexed depend on that email at the
                // moment the table is first read.
                return this.analyticsQuery ?? (this.analyticsQuery = AnalyticsQueryBO.GetByEmail(AnalyticsAPI.Instance.GetCurrentEmail()).AnalyticsQuery);
            }
            set
            {
                this.analyticsQuery = value;
            }
        }

        #region Свойства
        protected Guid CurrentUser
        {
            private get { return userId; }
            set { userId = value; }
        }
        #endregion

        #region Конструктор
        /// <summary>
        /// Wires and starts the polling worker at once, so queued Run calls begin to be served as
        /// soon as the object exists.
        /// </summary>
        protected LuceneBaseWorker(string dirIndex)
        {
            // ReportProgress throws unless WorkerReportsProgress is true, and CancelAsync throws
            // unless WorkerSupportsCancellation is true; this worker uses both.
            WorkerReportsProgress = true;
            WorkerSupportsCancellation = true;
            // The path is only wrapped here; nothing is read from disk until a run opens it.
            directory = new DirectoryInfo(dirIndex);
            this.queueWorker.DoWork += this.queueWorker_DoWork;
            this.queueWorker.RunWorkerAsync();
        }
        #endregion

        #region Публичные методы
        /// <summary>
        /// Does not start work directly. The argument is queued, and the polling worker starts a
        /// run with it once this worker is idle, so several calls are served one after another in
        /// order. A null argument is dequeued and dropped without a run.
        /// </summary>
        public void Run(object param)
        {
            lock (locker)
            {
                // Locked because the polling thread dequeues from the same Queue, which is not
                // thread-safe.
                parameters.Enqueue(param);
            }
        }

        /// <summary>
        /// Stops both workers. The polling loop ends, so no further queued arguments are started. A
        /// run in progress sees CancellationPending, returns early from its per-row helpers and
        /// skips optimization.
        /// </summary>
        public void Stop()
        {
            // CancelAsync throws InvalidOperationException when WorkerSupportsCancellation is
            // false, and the polling worker was created with the default false, so the flags are
            // set first.
            this.queueWorker.WorkerSupportsCancellation = true;
            WorkerSupportsCancellation = true;
            this.queueWorker.CancelAsync();
            CancelAsync();
        }
        #endregion

        #region DoWork

        /// <summary>
        /// Runs on the worker thread once per dequeued argument; e.Argument holds the value that
        /// was passed to Run.
        /// </summary>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            // Raises any DoWork handlers attached from outside before the indexing itself.
            base.OnDoWork(e);
            _log.Debug("Start indexing");

            ReportProgress(0);
            // A Stop that arrives before indexing starts ends the run here, without touching the
            // index and without the final progress report of 100.
            if (CancellationPending)
                return;
            this.indexPeriod(e);
            // Reached even when indexing failed, because indexPeriod catches its own exceptions,
            // so loaded tables are released at the end of every run that got this far.
            this.clearBOData();
            ReportProgress(100);
        }

        /// <summary>
        /// Nulls the cached tables through their setters so the next run reloads them from the data
        /// layer. The Account, AccountTransaction, AssemblyDates and AnalyticsQuery tables and the
        /// DeptorAccounts map are not reset here and stay loaded.
        /// </summary>
        private void clearBOData()
        {
            Contact = null;
            Manager = null;
            ManagerProcedure = null;
            Deptor = null;
            ViewMngProcAction = null;
            DocumentGroupValues = null;
            MailIn = null;
            MailOut = null;
            CreditorClaim = null;
            Finanaliz = null;
            OtherMail = null;
            // Collect, wait for finalizers, then collect again so that objects freed by finalizers
            // are also reclaimed, returning the memory held by the large tables.
            GC.Collect();
            GC.WaitForPendingFinalizers();
            GC.Collect();
        }

        #region Методы для реализации
        /// <summary>
        /// Выполнение работы
        /// </summary>
        /// <param name="e"></param>
        protected abstract void Process(DoWorkEventArgs e);
        #endregion
        #endregion

        #region Общие функции
        /// <summary>
        /// Joins with single spaces. Empty parts leave extra spaces in the middle, which the
        /// analyzer ignores, and Trim removes spaces only at the ends: ("a", "", "b") gives "a  b".
        /// </summary>
        protected string CombineString(params string[] strings)
        {
            return CombineStringWithSeparator(" ", strings);
        }

        /// <summary>
        /// string.Join treats null elements as empty, so optional values may be passed unchecked.
        /// Callers use ";" as the separator to build composite keys.
        /// </summary>
        protected string CombineStringWithSeparator(string separator, params string[] strings)
        {
            return string.Join(separator, strings).Trim();
        }

        /// <summary>
        /// All four fields are stored so that GetDocKey can read id and type back from documents
        /// loaded from disk.
        /// </summary>
        protected static Document GetDocument(string id, string searchText, string showText, string type)
        {
            Document document = new Document();
            // id and search are analyzed by the Russian analyzer so they can be matched word by
            // word.
            document.Add(new Field(LuceneBaseWorker.IdField, id, Field.Store.YES, Field.Index.ANALYZED));
            document.Add(new Field(LuceneBaseWorker.SearchField, searchText, Field.Store.YES, Field.Index.ANALYZED));
            // show and type are kept verbatim: show for display, and type for the exact TermQuery
            // in DeleteDocument and the "type:id" key.
            document.Add(new Field(LuceneBaseWorker.ShowField, showText, Field.Store.YES, Field.Index.NOT_ANALYZED));
            document.Add(new Field(LuceneBaseWorker.TypeField, type, Field.Store.YES, Field.Index.NOT_ANALYZED));
            return document;
        }

        /// <summary>
        /// Кэш документов
        /// </summary>
        protected Dictionary<string, Document> DocumentCache
        {
            get
            {
                // Built on first use from the index opened by the current run, so the first read
                // must come after prepareIndex has set _fsDir. The private field is assigned only
                // here, so once built the map lasts as long as the worker, and AddDocument and
                // DeleteDocument keep it in step with the index.
                return this.documentCache ?? (this.documentCache = initDocumentCache());
            }
        }

        private Dictionary<string, Document> initDocumentCache()
        {
            Dictionary<string, Document> result = new Dictionary<string, Document>();
            // The read-only reader sees what was last committed, not documents added by the open
            // writer in this run; those reach the map through AddDocument instead.
            using (IndexReader reader = IndexReader.Open(_fsDir, true))
                for (int i = 0; i < reader.MaxDoc(); i++)
                {
                    Document doc = reader.Document(i);
                    string key = GetDocKey(doc);
                    // If the index holds several documents with the same type and id, only the one
                    // with the lowest document number is kept.
                    if (!result.ContainsKey(key))
                        result.Add(key, doc);
                }

            return result;
        }

        protected string GetDocKey(Document doc)
        {
            // Combines the stored type and id: type "T" with id "0a1b…9f" gives "T:0a1b…9f". The
            // same id under two types, such as one mail row indexed both as agreement and as
            // order, stays two separate entries.
            return string.Format("{0}:{1}", doc.GetField(LuceneBaseWorker.TypeField).StringValue(), doc.GetField(LuceneBaseWorker.IdField).StringValue());
        }
        #endregion

        #region Алгоритм работы
        /// <summary>
        /// Ensures closeIndex runs whether Process finishes, throws or is skipped, so the writer
        /// and directory are closed before the next run.
        /// </summary>
        private void indexPeriod(DoWorkEventArgs e)
        {
            try
            {
                // True means nothing should be indexed this run, because the run was cancelled or
                // the index is locked.
                if (this.prepareIndex())
                    return;
                this.Process(e);
            }
            catch (Exception x)
            {
                // Errors from Process are logged and swallowed, so a failed run still reports 100
                // and the polling worker can start the next queued argument.
                _log.Error("Ошибка при работе индекса", x);
            }
            finally
            {
                this.closeIndex();
            }
        }

        /// <summary>
        /// Returns true to skip the run. The directory is opened before the check, so closeIndex
        /// has something to close either way.
        /// </summary>
        private bool prepareIndex()
        {
            _fsDir = FSDirectory.Open(directory);
            // IsLocked is true while a write lock is held on the folder. A second writer could not
            // be created there, so the run is skipped and _writer stays null.
            if (CancellationPending || IndexWriter.IsLocked(_fsDir))
                return true;
            // DirectoryInfo caches Exists from when it was first read; Refresh makes the check
            // below reflect the folder as it is now.
            directory.Refresh();
            // The create flag is true only when the folder does not exist, which starts a new
            // index; otherwise the existing index is opened for appending. LIMITED caps each field
            // at Lucene's default of 10,000 terms, so very long search text is indexed only up to
            // that point.
            _writer = new IndexWriter(_fsDir, LuceneBaseWorker.Analyzer, !directory.Exists, IndexWriter.MaxFieldLength.LIMITED);
            return false;
        }

        /// <summary>
        /// Copes with a run that never created a writer. Every failure is logged rather than
        /// thrown, because this runs inside indexPeriod's finally block.
        /// </summary>
        private void closeIndex()
        {
            try
            {
                if (_writer != null)
                {
                    // Optimize merges all segments and can take a long time, so it and the
                    // explicit Commit are skipped after Stop to let the run end quickly.
                    if (!CancellationPending)
                    {
                        _log.Debug("Оптимизация");
                        _writer.Optimize();
                        _writer.Commit();
                    }
                    _writer.Close();
                }
                if (_fsDir != null && _fsDir.isOpen_ForNUnit)
                    _fsDir.Close();
                // Cleared so that a later run starts with a freshly opened directory and writer.
                _writer = null;
                _fsDir = null;
            }
            catch (Exception x)
            {
                _log.Error("Ошибка при закрытии индексации", x);
            }
            finally
            {
                // Runs even if closing failed, to release memory held by the closed writer.
                GC.Collect();
            }
        }
        #endregion

        /// <summary>
        /// Добавление документа в индекс
        /// </summary>
        /// <param name="doc"></param>
        protected void AddDocument(Document doc)
        {
            // Re-adding a key removes it from deleteDocs, so a record found again in this run is
            // no longer treated as deleted. If the key is already in the map nothing is written,
            // and existing documents are never updated here. Changed text only reaches the index
            // when DeleteDocument has run for that key first. Each real write increments
            // newObjectsCount.
            string key = GetDocKey(doc);
            if (this.deleteDocs.ContainsKey(key))
                this.deleteDocs.Remove(key);
            if (this.DocumentCache.ContainsKey(key))
                return;
            DocumentCache.Add(key, doc);
            _writer.AddDocument(doc);
            newObjectsCount++;
        }

        #region Обработка объектов
        /// <summary>
        /// Контакты
        /// </summary>
        /// <param name="c"></param>
        protected bool AddDocumentForObject(Contact c)
        {
            // Each AddDocumentFor… helper returns true only when cancellation is pending, telling
            // the calling loop to stop. False means carry on, whether or not a document was
            // written.
            if (CancellationPending)
                return true;

            // Nullable columns are turned into empty strings up front, because reading a null
            // column of a typed row throws.
            string bank_schet = c.Isbank_schetNull() ? string.Empty : c.bank_schet;
            string a_address = c.Isa_addressNull() ? string.Empty : c.a_address;
            string city = c.IscityNull() ? string.Empty : c.city;
            string post_index = c.Ispost_indexNull() ? string.Empty : c.post_index;
            string region1 = c.Isregion1Null() ? string.Empty : c.region1;
            string a_address2 = c.Isa_address2Null() ? string.Empty : c.a_address2;
            string city2 = c.Iscity2Null() ? string.Empty : c.city2;
            string post_index2 = c.Ispost_index2Null() ? string.Empty : c.post_index2;
            string region2 = c.Isregion2Null() ? string.Empty : c.region2;
            string phone = c.IsphoneNull() ? string.Empty : c.phone;
            string description = c.IsdescriptionNull() ? string.Empty : c.description;
            string bank_name = c.Isbank_nameNull() ? string.Empty : c.bank_name;

            // Persons show as last, first and middle name; any other contact type shows only
            // lastname.
            string show = (c.type_id == Core.GetGuid(Core.ContactType.Person)) ? string.Format("{0} {1} {2}", c.lastname, c.firstname, c.middlename) : c.lastname;

            string key = GetKey(c);
            // Trim strips leading and trailing '¤' characters and spaces from the show text, so a
            // person with an empty middle name loses the trailing space.
            Document docAdd = LuceneBaseWorker.GetDocument(key,
                                          CombineString(
                                              c.ContactFullName, c.lastname, c.firstname, c.middlename, c.inn, c.kpp, c.ogrn, bank_name, bank_schet, a_address, a_address2,
                                              phone, description, city, post_index, region1, city2, post_index2, region2
                                              ), show.Trim('¤', ' '), SearchResultGroupConverter.EnumToString(SearchResultGroup.Contacts));
            AddDocument(docAdd);
            return false;
        }

        /// <summary>
        /// Управляющие
        /// </summary>
        /// <param name="m"></param>
        protected bool AddDocumentForObject(Manager m)
        {
            // Follows the contact pattern. The search text covers names, passport, addresses, SRO
            // membership, insurance and diploma fields, and the show text is the full name alone.
            if (CancellationPending)
                return true;

            string passport_given = m.Ispassport_givenNull() ? string.Empty : m.passport_given;
            string passport_number = m.Ispassport_numberNull() ? string.Empty : m.passport_number;
            string passport_series = m.Ispassport_seriesNull() ? string.Empty : m.passport_series;
            string phone = m.IsphoneNull() ? string.Empty : m.phone;
            string c_address = m.Isc_addressNull() ? string.Empty : m.c_address;
            string a_address = m.Isa_addressNull() ? string.Empty : m.a_address;
            string a_city = m.Isa_cityNull() ? string.Empty : m.a_city;
            string a_region = m.Isa_regionNull() ? string.Empty : m.a_region;
            string a_index = m.Isa_indexNull() ? string.Empty : m.a_index;
            string memberof = m.IsmemberofNull() ? string.Empty : m.memberof;
            string member_no = m.Ismember_noNull() ? string.Empty : m.member_no;
            string shortsro = m.IsshortsroNull() ? string.Empty : m.shortsro;
            string ensurence_number = m.Isensurence_numberNull() ? string.Empty : m.ensurence_number;
            string h_address = m.Ish_addressNull() ? string.Empty : m.h_address;
            string h_city = m.Ish_cityNull() ? string.Empty : m.h_city;
            string h_region = m.Ish_regionNull() ? string.Empty : m.h_region;
            string h_index = m.Ish_indexNull() ? string.Empty : m.h_index;
            string sro_address = m.Issro_addressNull() ? string.Empty : m.sro_address;
            string diploma_number = m.Isdiploma_numberNull() ? string.Empty : m.diploma_number;

            string key = GetKey(m);
            Document docAdd = LuceneBaseWorker.GetDocument(key,
                                          CombineString(
                                              m.lastname, m.firstname, m.middlename, passport_given, passport_number, passport_series, phone, a_address, a_city, a_region, sro_address,
                                              h_address, h_city, h_region, ensurence_number, memberof, c_address, a_index, h_index, shortsro, member_no, diploma_number
                                              ),
                                              CombineString(m.lastname, m.firstname, m.middlename),
                                              SearchResultGroupConverter.EnumToString(SearchResultGroup.Manager));
            AddDocument(docAdd);
            return false;
        }

        /// <summary>
        /// Действия
        /// </summary>
        /// <param name="a"></param>
        protected bool AddDocumentForObject(GARTARO.Data.ViewMngProcActionDS.ViewMngProcActionRow a)
        {
            if (CancellationPending)
                return true;
            // Rows lacking any of the three ids cannot form the composite key, so they are skipped
            // without a document.
            if (a == null || a.Ismanager_idNull() || a.Isprocedure_idNull() || a.Isdeptor_idNull())
                return false;

            string a_document_body = a.Isa_document_bodyNull() ? string.Empty : a.a_document_body;

            // The key is action;manager;procedure;deptor, so the same action under another
            // procedure becomes a separate document.
            string key = this.GetKey(a);
            // For a_name "Meeting", p_shortname "A" and d_name "B" the show text is "Meeting (A:
            // B)".
            Document docAdd = LuceneBaseWorker.GetDocument(key,
                                          CombineString(
                                              a.a_name, a_document_body
                                              ), $"{ a.a_name} ({ a.p_shortname}: { a.d_name})", SearchResultGroupConverter.EnumToString(SearchResultGroup.Action));
            AddDocument(docAdd);
            return false;
        }

        /// <summary>
        /// Maps a status row to its view row through its procedure, so it is indexed with the same
        /// key and text as the view-row overload. If the procedure or the view row is missing,
        /// nothing is indexed and false is returned. Cancellation is checked only inside the
        /// view-row overload.
        /// </summary>
        protected bool AddDocumentForObject(GARTARO.Data.ActionStatusDS.ActionStatusRow a)
        {
            var manproc = getManagerProcedureById(a.manproc_id);
            if (manproc == null)
                return false;
            var managerProcedureActionId = ViewMngProcAction.FirstOrDefault(v => v.action_id == a.action_id && v.manager_id == manproc.manager_id && v.procedure_id == manproc.procedure_id && v.deptor_id == manproc.deptor_id);
            return AddDocumentForObject(managerProcedureActionId);
        }

        /// <summary>
        /// Same mapping for action rows, so an action reached from either row type ends up under
        /// one "type:id" key and AddDocument writes it once.
        /// </summary>
        protected bool AddDocumentForObject(GARTARO.Data.ActionDS.ActionRow a)
        {
            var manproc = getManagerProcedureById(a.manproc_id);
            if (manproc == null)
                return false;
            var managerProcedureActionId = ViewMngProcAction.FirstOrDefault(v => v.action_id == a.action_id && v.manager_id == manproc.manager_id && v.procedure_id == manproc.procedure_id && v.deptor_id == manproc.deptor_id);
            return AddDocumentForObject(managerProcedureActionId);
        }

        /// <summary>
        /// Процедура
        /// </summary>
        /// <param name="p"></param>
        protected bool AddDocumentForObject(GARTARO.Data.ManagerProcedureDS.ManagerProcedureRow p)
        {
            if (CancellationPending)
                return true;

            // Dates are rendered with ToShortDateString, so the indexed text follows the current
            // culture's short date format.
            string assembly_date = p.Isassembly_dateNull() ? string.Empty : p.assembly_date.ToShortDateString();
            // The assigned manager date is indexed when it is present.
            string assigned_manager_date = p.Isassigned_manager_dateNull() ? string.Empty : p.assigned_manager_date.ToShortDateString();
            string verdict_id = p.Isverdict_idNull() ? string.Empty : p.verdict_id;
            string verdict_def_id = p.Isverdict_def_idNull() ? string.Empty : p.verdict_def_id;
            string procedure_start = p.Isprocedure_startNull() ? string.Empty : p.procedure_start.ToShortDateString();
            string poster_no = p.Isposter_noNull() ? string.Empty : p.poster_no;
            string m_shortname = p.Ism_shortnameNull() ? string.Empty : p.m_shortname;
            string m_firstname = p.Ism_firstnameNull() ? string.Empty : p.m_firstname;
            string m_lastname = p.Ism_lastnameNull() ? string.Empty : p.m_lastname;
            string m_middlename = p.Ism_middlenameNull() ? string.Empty : p.m_middlename;

            // The procedure's debtor supplies the identifying fields below; it is looked up by
            // deptor_id in the loaded Deptor table.
            Deptor d = Deptor.FindBydeptor_id(p.deptor_id);

            // Words from the procedure, its debtor, its contacts and its bank accounts all go into
            // one search text, so searching any of them finds this procedure.
            List<string> strings = new List<string>();
            strings.Add(p.p_name);
            strings.Add(m_shortname);
            strings.Add(p.d_name);
            strings.Add(p.judge_name);
            strings.Add(assembly_date);
            strings.Add(p.description);
            strings.Add(p.p_shortname);
            strings.Add(assigned_manager_date);
            strings.Add(verdict_id);
            strings.Add(verdict_def_id);
            strings.Add(d.fullname);
            strings.Add(d.inn);
            strings.Add(d.kpp);
            strings.Add(d.ogrn);
            strings.Add(d.okpo);
            strings.Add(procedure_start);
            strings.Add(d.a_address);
            strings.Add(d.a_address2);
            strings.Add(d.city);
            strings.Add(d.city2);
            strings.Add(d.region1);
            strings.Add(d.region2);
            strings.Add(d.phone);
            strings.Add(d.phone_code);
            strings.Add(d.post_index);
            strings.Add(d.post_index2);
            strings.Add(d.celphone);
            strings.Add(d.manager_firstname);
            strings.Add(d.manager_lastname);
            strings.Add(d.manager_middlename);
            strings.Add(poster_no);
            strings.Add(m_firstname);
            strings.Add(m_lastname);
            strings.Add(m_middlename);

            // Contact and judge names are added only when their ids are set; both ids are looked
            // up in the contact table.
            if (!p.Iscontact_idNull())
            {
                Contact contact_id = Contact.FindBycontact_id(p.contact_id);
                strings.Add(contact_id.ContactFullName);
            }

            if (!p.Isjudge_idNull())
            {
                Contact judge_id = Contact.FindBycontact_id(p.judge_id);
                strings.Add(judge_id.ContactFullName);
            }

           // Adds the bank name and account number of every account the debtor has; a debtor
           // without accounts adds nothing.
           if(this.DeptorAccounts.ContainsKey(p.deptor_id)) foreach(var account in this.DeptorAccounts[p.deptor_id])
            {
                strings.Add(account.bank_fullname);
                strings.Add(account.account);
             }

            // The show text uses the same "short: debtor" form as getManagerProcedureName.
            Document docAdd = LuceneBaseWorker.GetDocument(GetKey(p),
                                          CombineString(
                                              strings.ToArray()
                                              ), string.Format("{0}: {1}", p.p_shortname, p.d_name), SearchResultGroupConverter.EnumToString(SearchResultGroup.Procedure));
            AddDocument(docAdd);
            return false;
        }

        /// <summary>
        /// The show text is the document name alone when sender is empty, and "name (sender)"
        /// otherwise.
        /// </summary>
        protected bool AddDocumentForObject(LetterOut mail)
        {
            if (CancellationPending)
                return true;

            string sender = mail.IssenderNull() ? string.Empty : mail.sender;
            string notes = mail.IsnotesNull() ? string.Empty : mail.notes;

            string key = GetKey(mail);
            Document docAdd = LuceneBaseWorker.GetDocument(key,
                                          CombineString(
                                              mail.mail_number, mail.document_name, sender, notes
                                              ),
                                              string.IsNullOrEmpty(sender) ? mail.document_name : string.Format("{0} ({1})", mail.document_name, sender),
                                              SearchResultGroupConverter.EnumToString(SearchResultGroup.MailOut));
            AddDocument(docAdd);
            return false;
        }

        /// <summary>
        /// Unlike the outgoing overload, this one always formats the show text as the document name
        /// followed by the sender in parentheses.
        /// </summary>
        protected bool AddDocumentForObject(LetterIn mail)
        {
            if (CancellationPending)
                return true;

            string sender = mail.IssenderNull() ? string.Empty : mail.sender;
            string notes = mail.IsnotesNull() ? string.Empty : mail.notes;

            string key = GetKey(mail);
            Document docAdd = LuceneBaseWorker.GetDocument(key,
                                          CombineString(
                                              mail.mail_number, mail.document_name, sender, notes
                                              ),
                                              string.Format("{0} ({1})", mail.document_name, sender),
                                              SearchResultGroupConverter.EnumToString(SearchResultGroup.MailIn));
            AddDocument(docAdd);
            return false;
        }

        /// <summary>
        /// Document templates index only their name, as both search and show text, under the
        /// DocTemplate type.
        /// </summary>
        protected bool AddDocumentForObject(GARTARO.Data.DocumentGroupValuesDS.DocumentGroupValuesRow docgroup)
        {
            if (CancellationPending)
                return true;

            var key = GetKey(docgroup);
            Document docAdd = LuceneBaseWorker.GetDocument(key,
                                          docgroup.documentname, docgroup.documentname,
                                          SearchResultGroupConverter.EnumToString(SearchResultGroup.DocTemplate));
            AddDocument(docAdd);
            return false;
        }

        /// <summary>
        /// Shares the DocTemplate type and the document_id key with the template overload, so a
        /// template and a document with the same id map to one "type:id" key and only the first one
        /// is written.
        /// </summary>
        protected bool AddDocumentForObject(GARTARO.Data.DocumentDS.DocumentRow docgroup)
        {
            if (CancellationPending)
                return true;

            var key = GetKey(docgroup);
            Document docAdd = LuceneBaseWorker.GetDocument(key,
                                          docgroup.name, docgroup.name,
                                          SearchResultGroupConverter.EnumToString(SearchResultGroup.DocTemplate));
            AddDocument(docAdd);
            return false;
        }

        /// <summary>
        /// Search text holds item number, name, comment, inventory number and sum; the show text
        /// adds the procedure name when one is found.
        /// </summary>
        protected bool AddDocumentForObject(Item i)
        {
            if (CancellationPending)
                return true;

            string inventory_number = i.Isinventory_numberNull() ? string.Empty : i.inventory_number;
            string item_sum = i.Isitem_sumNull() ? string.Empty : i.item_sum.ToString("G");
            string comment = i.IscommentNull() ? string.Empty : i.comment;
            string manproc_id = getManagerProcedureName(i.manproc_id);

            string key = this.GetKey(i);
            Document docAdd = LuceneBaseWorker.GetDocument(key,
                                          CombineString(
                                              i.item_number.ToString(),i.name,comment, inventory_number, item_sum
                                              ), string.IsNullOrEmpty(manproc_id)?i.name:string.Format("{0} ({1})",i.name,manproc_id), SearchResultGroupConverter.EnumToString(SearchResultGroup.Item));
            AddDocument(docAdd);
            return false;
        }

        /// <summary>
        /// Debts are indexed under the Item type and show the debtor name; inventory_number holds
        /// the sum text here.
        /// </summary>
        protected bool AddDocumentForObject(GARTARO.Data.DeptorsDebtDS.DeptorsDebtRow i)
        {
            if (CancellationPending)
                return true;

            string inventory_number = i.IsSummNull() ? string.Empty : i.Summ.ToString("G");
            string comment = i.IscommentNull() ? string.Empty : i.comment;
            string debitor_address = i.IsDebitorAddressNull() ? string.Empty : i.DebitorAddress;

            string key = this.GetKey(i);
            Document docAdd = LuceneBaseWorker.GetDocument(key,
                                          CombineString(
                                              i.DebtNumber.ToString(), i.DebitorName, debitor_address, comment, inventory_number
                                              ), i.DebitorName, SearchResultGroupConverter.EnumToString(SearchResultGroup.Item));
            AddDocument(docAdd);
            return false;
        }

        /// <summary>
        /// When the claim has a building_id, the building sum is shown and searched, otherwise
        /// claim_sum. A claim_sum of 1000 with no building shows as "1000р. от &lt;date&gt;
        /// (&lt;name&gt;)".
        /// </summary>
        protected bool AddDocumentForRegistry(ClaimRegistry reg)
        {
            if (CancellationPending)
                return true;

            string date_in = reg.Isdate_inNull() ? string.Empty : reg.date_in.ToShortDateString();
            string claim_sum = reg.Isbuilding_idNull()?reg.claim_sum.ToString():reg.building_sum.ToString();
            string contact_name = reg._name;
            string claim = reg.IsclaimNull() ? string.Empty : reg.claim;
            string exclude_reason = reg.Isexclude_reasonNull() ? string.Empty : reg.exclude_reason;
            // The stored _name may be empty. In that case the name comes from the contact row, and
            // it stays empty if that contact is not in the loaded table.
            if (string.IsNullOrEmpty(contact_name) && !reg.Is_contact_idNull())
            {
                Contact contact = Contact.FindBycontact_id(reg._contact_id);
                if (contact != null)
                    contact_name = contact.ContactFullName;
            }

            string key = GetKey(reg);
            Document docAdd = LuceneBaseWorker.GetDocument(key,
                                          CombineString(
                                              contact_name, claim_sum, reg.note, reg._exclude_reason,reg.reason, claim, exclude_reason
                                              ),
                                              string.Format("{0}р. от {1} ({2})", claim_sum, date_in, contact_name),
                                              SearchResultGroupConverter.EnumToString(SearchResultGroup.Registry));
            AddDocument(docAdd);
            return false;
        }
        
        /// <summary>
        /// Current registry claims always use claim_sum and are grouped as CurrRegistry. They share
        /// GetKey with the registry overload, and the type keeps their documents apart.
        /// </summary>
        protected bool AddDocumentForCurrentRegistry(ClaimRegistry reg)
        {
            if (CancellationPending)
                return true;

            string date_in = reg.Isdate_inNull() ? string.Empty : reg.date_in.ToShortDateString();
            string contact_name = reg._name;
            string claim = reg.IsclaimNull() ? string.Empty : reg.claim;
            if (string.IsNullOrEmpty(contact_name) && !reg.Is_contact_idNull())
            {
                Contact contact = Contact.FindBycontact_id(reg._contact_id);
                if (contact != null)
                    contact_name = contact.ContactFullName;
            }

            string key = GetKey(reg);
            Document docAdd = LuceneBaseWorker.GetDocument(key,
                                          CombineString(
                                              contact_name, reg.claim_sum.ToString(), reg._exclude_reason,reg.reason, claim
                                              ),
                                              string.Format("{0}р. от {1} ({2})", reg.claim_sum.ToString(), date_in, contact_name),
                                              SearchResultGroupConverter.EnumToString(SearchResultGroup.CurrRegistry));
            AddDocument(docAdd);
            return false;
        }

        /// <summary>
        /// Финаналитика
        /// </summary>
        /// <param name="fin"></param>
        protected bool AddDocumentForObject(Finanaliz fin)
        {
            // Financial analysis entries are searched by name only; the show text adds the
            // procedure when one is found.
            var manproc_id = getManagerProcedureName(fin.manproc_id);

            if (CancellationPending)
                return true;

            Document docAdd = LuceneBaseWorker.GetDocument(GetKey(fin),
                                          fin.name,string.IsNullOrEmpty(manproc_id)?fin.name:string.Format("{0} ({1})",fin.name,manproc_id),SearchResultGroupConverter.EnumToString(SearchResultGroup.Finanalyze));
            AddDocument(docAdd);
            return false;
        }

        /// <summary>
        /// Договор
        /// </summary>
        /// <param name="mail"></param>
        protected bool AddDocumentForAgreement(MailOther mail)
        {
            if (CancellationPending)
                return true;

            string key = GetKey(mail);
            // The format string depends on contact_name: "{0}" ignores the extra argument, while
            // "{0} ({1})" appends the contact in parentheses.
            Document docAdd = GetDocument(key, CombineString(mail.mail_number, mail.document_name, mail.notes, mail.contact_name),
                                          string.Format(string.IsNullOrEmpty(mail.contact_name) ? "{0}" : "{0} ({1})", mail.document_name, mail.contact_name),
                                          SearchResultGroupConverter.EnumToString(SearchResultGroup.Agreement));
            AddDocument(docAdd);
            return false;
        }

        /// <summary>
        /// Gives MailAgreement rows the same fields and type as the MailOther overload; both are
        /// keyed by mail_id.
        /// </summary>
        protected bool AddDocumentForAgreement(MailAgreement mail)
        {
            if (CancellationPending)
                return true;

            string key = GetKey(mail);
            Document docAdd = GetDocument(key, CombineString(mail.mail_number, mail.document_name, mail.notes, mail.contact_name),
                                          string.Format(string.IsNullOrEmpty(mail.contact_name) ? "{0}" : "{0} ({1})", mail.document_name, mail.contact_name),
                                          SearchResultGroupConverter.EnumToString(SearchResultGroup.Agreement));
            AddDocument(docAdd);
            return false;
        }

        /// <summary>
        /// Рапоряжение
        /// </summary>
        /// <param name="mail"></param>
        protected bool AddDocumentForOrder(MailOther mail)
        {
            // Orders are searched by number, name and notes and show the document name.
            if (CancellationPending)
                return true;

            String key = GetKey(mail);
            Document docAdd = GetDocument(key, CombineString(mail.mail_number, mail.document_name, mail.notes),
                                          mail.document_name,SearchResultGroupConverter.EnumToString(SearchResultGroup.Order));
            AddDocument(docAdd);
            return false;
        }

        protected bool AddDocumentForOrder(Order mail)
        {
            if (CancellationPending)
                return true;

            String key = GetKey(mail);
            Document docAdd = GetDocument(key, CombineString(mail.mail_number, mail.document_name, mail.notes),
                                          mail.document_name, SearchResultGroupConverter.EnumToString(SearchResultGroup.Order));
            AddDocument(docAdd);
            return false;
        }

        /// <summary>
        /// Иные Документы
        /// </summary>
        /// <param name="mail"></param>
        protected bool AddDocumentForOtherDoc(MailOther mail)
        {
            // Other documents use the order fields under the OtherDoc type, so one mail_id can
            // appear once per type.
            if (CancellationPending)
                return true;

            string key = GetKey(mail);
            Document docAdd = GetDocument(key, CombineString(mail.mail_number, mail.document_name, mail.notes),
                                          mail.document_name, SearchResultGroupConverter.EnumToString(SearchResultGroup.OtherDoc));
            AddDocument(docAdd);
            return false;
        }

        /// <summary>
        /// Счета
        /// </summary>
        /// <param name="a"></param>
        protected bool AddDocumentForObject(Account a)
        {
            if (CancellationPending)
                return true;

            // Accounts are searched by name and notes; the show text adds the procedure when one
            // is found.
            string manproc_id = getManagerProcedureName(a.manproc_id);

            string key = GetKey(a);
            Document docAdd = LuceneBaseWorker.GetDocument(key,
                                          CombineString(
                                              a.account_name, a.notes
                                              ),string.IsNullOrEmpty(manproc_id)?a.account_name:string.Format("{0} ({1})", a.account_name,manproc_id), SearchResultGroupConverter.EnumToString(SearchResultGroup.Account));
            AddDocument(docAdd);
            return false;
        }

        /// <summary>
        /// Транзакции
        /// </summary>
        /// <param name="tr"></param>
        protected bool AddDocumentForTransaction(Allocation tr)
        {
            if (CancellationPending)
                return true;

            // Transactions with a zero amount are skipped, and false is still returned so the loop
            // continues.
            if (tr.amount != 0)
            {
                string doctype = tr.IsdoctypeNull() ? string.Empty : tr.doctype;
                string payer = tr.IspayerNull() ? string.Empty : tr.payer;
                string notes = tr.IsnotesNull() ? string.Empty : tr.notes;
                string docnum = tr.IsdocnumNull() ? string.Empty : tr.docnum;


                string key = GetKey(tr);
                // With amount 250 and payer "P" the show text is "250р. от <date> (P)"; without a
                // payer the parenthesis is left out.
                Document docAdd = LuceneBaseWorker.GetDocument(key,
                                              CombineString(docnum,doctype,
                                                  payer, tr.amount.ToString(), notes
                                                  ),
                                                  string.Format(string.IsNullOrEmpty(payer) ? "{0}р. от {1}" : "{0}р. от {1} ({2})", tr.amount, tr.transaction_date.ToShortDateString(), payer),
                                                  SearchResultGroupConverter.EnumToString(SearchResultGroup.Transaction));
                AddDocument(docAdd);
            }
            return false;
        }

        /// <summary>
        /// Переводы
        /// </summary>
        /// <param name="tr"></param>
        protected bool AddDocumentForTransfer(Allocation tr)
        {
            if (CancellationPending)
                return true;

            // Uses the same zero-amount rule. A transfer has the transaction_id key but the
            // Transfer type, so a row indexed both as transaction and as transfer gives two
            // documents.
            if (tr.amount != 0)
            {
                string notes = tr.IsnotesNull() ? string.Empty : tr.notes;
                string docnum = tr.IsdocnumNull() ? string.Empty : tr.docnum;


                string key = GetKey(tr);
                Document docAdd = LuceneBaseWorker.GetDocument(key,
                                              CombineString(docnum,
                                                  tr.amount.ToString(), notes
                                                  ),
                                                  string.Format("{0}р. от {1}", tr.amount, tr.transaction_date.ToShortDateString()),
                                                  SearchResultGroupConverter.EnumToString(SearchResultGroup.Transfer));
                AddDocument(docAdd);
            }
            return false;
        }

        /// <summary>
        /// Собрания
        /// </summary>
        /// <param name="a"></param>
        protected bool AddDocumentForObject(GARTARO.Data.AssemblyDS.AssemblyRow a)
        {
            return false;
        }

        /// <summary>
        /// Аналитика
        /// </summary>
        /// <param name="a"></param>
        protected bool AddDocumentForObject(AnalyticsRow a)
        {
            if (CancellationPending)
                return true;
            
            // Queries still in the Waiting status are not indexed; status is converted to int for
            // comparison with the enum value.
            if (System.Convert.ToInt32(a.status) != (int)StatusRequest.Waiting)
            {
                string name = a.IsnameNull() ? string.Empty : a.name;
                // The show text uses the description registered for the request type code rather
                // than the raw code.
                string type=CodeAndDescriptionAttribute.GetDescriptionByCode(a.type,typeof(TypeRequest));

                string key = GetKey(a);
                Document docAdd = LuceneBaseWorker.GetDocument(key,
                                                    name,
                                                    string.Format("{0} ({1})", name,type),
                                                    SearchResultGroupConverter.EnumToString(SearchResultGroup.Analytics));
                AddDocument(docAdd);
            }
            return false;
        }
        #endregion

        #region Получение ключей
        /// <summary>
        /// Single-id keys are the Guid in "N" format: 32 hex digits with no hyphens or braces.
        /// </summary>
        protected static string GetKey(Contact c)
        {
            return c.contact_id.ToString("N");
        }

        protected static string GetKey(Manager m)
        {
            return m.manager_id.ToString("N");
        }

        /// <summary>
        /// Parts are joined in the fixed order action;manager;procedure;deptor, so Guids g1 to g4
        /// give "g1;g2;g3;g4".
        /// </summary>
        protected string GetKey(GARTARO.Data.ViewMngProcActionDS.ViewMngProcActionRow a)
        {
            string sep = ";";

            return CombineStringWithSeparator(sep, a.action_id.ToString("N"),
                a.manager_id.ToString("N"),
                a.procedure_id.ToString("N"),
                a.deptor_id.ToString("N"));

        }

        /// <summary>
        /// Produces the same key as the view-row overload for the matching action. It assumes a
        /// procedure row exists for a.manproc_id.
        /// </summary>
        protected string GetKey(GARTARO.Data.ActionStatusDS.ActionStatusRow a)
        {
            var manproc = this.getManagerProcedureById(a.manproc_id);
            string sep = ";";

            return CombineStringWithSeparator(sep, a.action_id.ToString("N"),
                manproc.manager_id.ToString("N"),
                manproc.procedure_id.ToString("N"), manproc.deptor_id.ToString("N"));
        }

        /// <summary>
        /// Same key as the view-row overload, built through the action's procedure, which is
        /// likewise assumed to exist.
        /// </summary>
        protected string GetKey(Action a)
        {
            var manproc = this.getManagerProcedureById(a.manproc_id);
            string sep = ";";

            return CombineStringWithSeparator(sep, a.action_id.ToString("N"),
                manproc.manager_id.ToString("N"),
                manproc.procedure_id.ToString("N"), manproc.deptor_id.ToString("N"));
        }

        protected static string GetKey(GARTARO.Data.ManagerProcedureDS.ManagerProcedureRow p)
        {
            return p.manproc_id.ToString("N");
        }

        protected static string GetKey(LetterOut mail)
        {
            return mail.mail_id.ToString("N");
        }

        protected static string GetKey(LetterIn mail)
        {
            return mail.mail_id.ToString("N");
        }
        protected static string GetKey(GARTARO.Data.DocumentGroupValuesDS.DocumentGroupValuesRow docgroup)
        {
            return docgroup.document_id.ToString("N");
        }
        protected static string GetKey(GARTARO.Data.DocumentDS.DocumentRow docgroup)
        {
            return docgroup.document_id.ToString("N");
        }
        /// <summary>
        /// The key is item;group;manproc, so the same item id in another group or procedure is a
        /// different document.
        /// </summary>
        protected string GetKey(Item i)
        {
            string sep = ";";

            return CombineStringWithSeparator(sep, i.item_id.ToString("N"),
                i.group_id.ToString("N"),
                i.manproc_id.ToString("N"));
        }

        /// <summary>
        /// Puts the fixed DeptorDebt group Guid in the group slot, so debt keys have the same
        /// three-part shape as item keys with their own group value.
        /// </summary>
        protected string GetKey(GARTARO.Data.DeptorsDebtDS.DeptorsDebtRow i)
        {
            string sep = ";";

            return CombineStringWithSeparator(sep,i.ID.ToString("N"),
                Core.GetGuid(Core.SystemItemGroups.DeptorDebt).ToString("N"),
                i.manproc_id.ToString("N"));
        }

        protected static string GetKey(ClaimRegistry reg)
        {
            return reg.claim_id.ToString("N");
        }

        protected static string GetKey(Finanaliz fin)
        {
            return fin.finanaliz_id.ToString("N");
        }

        protected static string GetKey(MailOther mail)
        {
            return mail.mail_id.ToString("N");
        }

        protected static string GetKey(Order mail)
        {
            return mail.mail_id.ToString("N");
        }

        protected static string GetKey(MailAgreement mail)
        {
            return mail.mail_id.ToString("N");
        }

        protected static string GetKey(Account a)
        {
            return a.account_id.ToString("N");
        }

        protected static string GetKey(Allocation tr)
        {
            return tr.transaction_id.ToString("N");
        }

        protected static string GetKey(GARTARO.Data.AssemblyDS.AssemblyRow a)
        {
            return a.assembly_id.ToString("N");
        }

        protected static string GetKey(AnalyticsRow a)
        {
            return a.analytics_query_id.ToString("N");
        }

        #endregion

        /// <summary>
        /// The id field is analyzed, so a key of several ids joined by ';' is indexed as one token
        /// per id, in order. The id is matched as that phrase, among the documents of its type (a
        /// field kept verbatim), so a document that shares only some of these ids (another action
        /// of the same procedure, the manager's own) stays.
        /// </summary>
        protected void DeleteDocument(string id, string type)
        {
            // Drops the "type:id" entry first, so a later AddDocument for the same key in this run
            // writes the new document. This is how a changed record gets replaced.
            if (DocumentCache.ContainsKey(string.Format("{0}:{1}", type, id)))
                DocumentCache.Remove(string.Format("{0}:{1}", type, id));
            BooleanQuery query = new BooleanQuery();
            // The quotes turn the id into a phrase query, parsed with the shared analyzer so it
            // matches the tokens the id produced when indexed.
            query.Add(new QueryParser(Lucene.Net.Util.Version.LUCENE_29, LuceneBaseWorker.IdField, LuceneBaseWorker.Analyzer).Parse("\"" + id + "\""), BooleanClause.Occur.MUST);
            query.Add(new TermQuery(new Term(LuceneBaseWorker.TypeField, type)), BooleanClause.Occur.MUST);
            // The deletion goes to the open writer together with the run's other changes.
            _writer.DeleteDocuments(query);
        }

        /// <summary>
        /// Polls until Stop cancels it. Each pass starts at most one queued argument, and only
        /// while this worker is idle, because RunWorkerAsync throws while a run is in progress.
        /// </summary>
        private void queueWorker_DoWork(object s, System.ComponentModel.DoWorkEventArgs e)
        {
            while (!this.queueWorker.CancellationPending)
            {
                if (IsBusy == false)
                {
                    {
                        object task = null;
                        lock (locker)
                        {
                            // Count is checked first because Dequeue throws on an empty queue.
                            if (parameters.Count > 0)
                                task = parameters.Dequeue();
                        }

                        if (task != null && !IsBusy)
                        {
                            this.RunWorkerAsync(task);
                        }
                    }
                }
                // The sleep bounds the polling cost. A queued argument waits up to about a second
                // before its run starts, and queued arguments start no faster than one per second.
                System.Threading.Thread.Sleep(1000);
            }
        }

    }
}
