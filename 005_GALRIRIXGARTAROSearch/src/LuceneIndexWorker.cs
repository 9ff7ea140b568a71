/*
 * Rebuilds the search index in one pass over every kind of business object. Process marks every
 * cached document as a removal candidate in deleteDocs, then runs a fixed, ordered list of adders,
 * each of which walks one or more row sets and hands every row to a matching AddDocumentFor
 * helper. A true result from a helper, or any exception, ends the whole pass at that point. Only
 * when the pass runs to the end does RemovingNotExistDocs delete what deleteDocs then holds, after
 * which the elapsed time and counts are logged.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Lucene.Net.Documents;
using Lucene.Net.QueryParsers;
using GALRIRIX.GARTARO.Data.BO;

namespace GALRIRIX.GARTARO.Search {
    public class LuceneIndexWorker : LuceneBaseWorker {
        /// <summary>
        /// Set by RunFunctionsWithCatch and read right after it in Process; it is reset to false at
        /// the start of every pass, so a stop in one run does not block removal in the next.
        /// </summary>
        private bool passStoppedEarly;

        public LuceneIndexWorker(string dirIndex, Guid currentUser) : base(dirIndex) {
            CurrentUser = currentUser;
        }

        protected override void Process(DoWorkEventArgs e) {
            // Seeds deleteDocs with every cached document before any adder runs, keyed the same
            // way as DocumentCache; RemovingNotExistDocs later deletes whatever entries deleteDocs
            // holds at that time.
            foreach (var luceneKey in DocumentCache.Keys) {
                deleteDocs.Add(luceneKey, DocumentCache[luceneKey]);
            }


            var timeStart = DateTime.Now;
            // List order is run order: the first adder that returns true or throws stops the pass,
            // so kinds later in the list are not indexed in that run. Each key is the message
            // logged with the exception from its adder.
            var functions = new List<KeyValuePair<string, Func<bool>>>();
            functions.Add(new KeyValuePair<string, Func<bool>>("Contact index error", AddContacts));
            functions.Add(new KeyValuePair<string, Func<bool>>("Manager index error", AddManagers));
            functions.Add(new KeyValuePair<string, Func<bool>>("Action index error", AddActions));
            functions.Add(new KeyValuePair<string, Func<bool>>("Procedure index error", AddProcedures));
            functions.Add(new KeyValuePair<string, Func<bool>>("Mail index error", AddMails));
            functions.Add(new KeyValuePair<string, Func<bool>>("Item index error", AddItems));
            functions.Add(new KeyValuePair<string, Func<bool>>("Docuement template index error", AddTemplates));
            functions.Add(new KeyValuePair<string, Func<bool>>("Registry index error", AddRegistry));
            functions.Add(new KeyValuePair<string, Func<bool>>("Current Registry index error", AddCurrentRegistry));
            functions.Add(new KeyValuePair<string, Func<bool>>("Analyze index error", AddFinanaliz));
            functions.Add(new KeyValuePair<string, Func<bool>>("Agreement index error", AddAgreements));
            functions.Add(new KeyValuePair<string, Func<bool>>("Order index error", AddOrders));
            functions.Add(new KeyValuePair<string, Func<bool>>("Other doc index error", AddOtherDocs));
            functions.Add(new KeyValuePair<string, Func<bool>>("Account index error", AddAccount));
            functions.Add(new KeyValuePair<string, Func<bool>>("Transaction index error", AddAccountTransaction));
            functions.Add(new KeyValuePair<string, Func<bool>>("Transfer index error", AddTransfer));
            functions.Add(new KeyValuePair<string, Func<bool>>("Assembly index error", AddAssembly));
            functions.Add(new KeyValuePair<string, Func<bool>>("Analytics index error", AddAnalytics));

            RunFunctionsWithCatch(functions);

            // Skipped when the pass stopped early, so entries for kinds that were never reached
            // stay in the index.
            if (!passStoppedEarly) {
                RemovingNotExistDocs();
            }

            // Subtracting two DateTime values gives a TimeSpan, so the log shows a duration such
            // as 00:02:05.3100000, not a point in time.
            var timeEnd = DateTime.Now - timeStart;
            _log.Debug(string.Format("create index for objects: {0}", timeEnd));
            _log.Debug(String.Format("new objects: {0}", newObjectsCount));
            _log.Debug(String.Format("need to delete docs: {0}", this.deleteDocs.Count));
        }

        /// <summary>
        /// Deletes from the index, through _writer, each document in deleteDocs. Cancellation is
        /// checked before each entry, so a cancel part way through leaves the remaining entries in
        /// the index.
        /// </summary>
        private void RemovingNotExistDocs() {
            foreach (var idToRemove in deleteDocs) {
                if (CancellationPending) {
                    return;
                }
                // The stored IdField value is lower-cased and parsed against IdField with the
                // shared Analyzer; an id stored as "ABC" becomes query text "abc", and every
                // document matching that query is deleted.
                _writer.DeleteDocuments(new QueryParser(Lucene.Net.Util.Version.LUCENE_29, IdField, Analyzer).Parse(idToRemove.Value.GetField(IdField).StringValue().ToLowerInvariant()));
            }
        }

        /// <summary>
        /// Runs the adders in order and stops at the first one that reports a stop or throws,
        /// recording this in passStoppedEarly. A null list leaves the flag false, which in Process
        /// would let the removal step run.
        /// </summary>
        private void RunFunctionsWithCatch(IEnumerable<KeyValuePair<string, Func<bool>>> functions) {

            passStoppedEarly = false;
            if (functions == null) {
                return;
            }
            foreach (var functionItem in functions) {
                if (RunWithCatch(functionItem.Value, functionItem.Key)) {
                    passStoppedEarly = true;
                    return;
                }
            }
        }

        /// <summary>
        /// Turns an exception into a stop: the error is logged with the given message and true is
        /// returned, just as if the adder itself had asked to stop.
        /// </summary>
        private bool RunWithCatch(Func<bool> function, string message) {
            try {
                return function.Invoke();
            }
            catch (Exception exception) {
                _log.Error(message, exception);
                return true;
            }
        }

        /// <summary>
        /// Every adder follows this shape: it returns true as soon as a helper returns true for a
        /// row, leaving the remaining rows unvisited, and false only after all rows were handled.
        /// </summary>
        private bool AddContacts() {
            //Контакты
            foreach (var row in Contact) {
                if (AddDocumentForObject(row)) {
                    return true;
                }
            }
            return false;
        }

        private bool AddManagers() {
            //Менеджеры
            foreach (var row in Manager) {
                if (AddDocumentForObject(row)) {
                    return true;
                }
            }
            return false;
        }

        private bool AddActions() {
            //Действия
            foreach (var row in ViewMngProcAction) {
                if (AddDocumentForObject(row)) {
                    return true;
                }
            }
            return false;
        }

        private bool AddProcedures() {
            //Процедуры
            foreach (var row in ManagerProcedure) {
                if (AddDocumentForObject(row)) {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Incoming rows are handled before outgoing ones; a stop inside MailIn means MailOut is
        /// not visited at all.
        /// </summary>
        private bool AddMails() {
            //Входящая почта
            foreach (var row in this.MailIn) {
                if (AddDocumentForObject(row)) {
                    return true;
                }
            }

            //Исходящая почта
            foreach (var row in this.MailOut) {
                if (AddDocumentForObject(row)) {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Both row sets are loaded through GetAll on every call rather than read from a property
        /// of this worker.
        /// </summary>
        private bool AddItems() {
            //Заказы
            foreach (var row in ItemListBO.GetAll().ItemList) {
                if (AddDocumentForObject(row)) {
                    return true;
                }
            }

            //Должники
            foreach (var row in DeptorDebtsBO.GetAll().DeptorsDebt) {
                if (AddDocumentForObject(row)) {
                    return true;
                }
            }
            return false;
        }

        private bool AddTemplates() {
            //Образцы документов
            foreach (var row in DocumentGroupValues) {
                if (AddDocumentForObject(row)) {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// CreditorClaim is split by _queue between this adder and AddCurrentRegistry: values 11 to
        /// 15 inclusive are skipped here and taken there, so a row with _queue 12 goes to the
        /// current registry while 10 or 16 comes here. Each row is thus handled by exactly one of
        /// the two.
        /// </summary>
        private bool AddRegistry() {
            //Реестр
            foreach (var row in CreditorClaim) {
                if (row._queue >= 11 && row._queue <= 15) {
                    continue;
                }
                if (AddDocumentForRegistry(row)) {
                    return true;
                }
            }
            return false;
        }

        private bool AddCurrentRegistry() {
            //Реестр (текущие)
            foreach (var row in CreditorClaim) {
                if (row._queue < 11 || row._queue > 15) {
                    continue;
                }
                if (AddDocumentForCurrentRegistry(row)) {
                    return true;
                }
            }
            return false;
        }

        private bool AddFinanaliz() {
            //Анализ
            foreach (var row in Finanaliz) {
                if (AddDocumentForObject(row)) {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// AddAgreements, AddOrders and AddOtherDocs each scan all of OtherMail and keep only their
        /// own document_type; a row whose type is none of agreement, order or other is indexed by
        /// none of them.
        /// </summary>
        private bool AddAgreements() {
            //Договоры
            foreach (var row in OtherMail) {
                if (row.document_type != (short) GALRIRIX.GARTARO.Data.MailOtherDS.document_enum.agreement) {
                    continue;
                }
                if (AddDocumentForAgreement(row)) {
                    return true;
                }
            }
            return false;
        }

        private bool AddOrders() {
            //Распоряжения
            foreach (var row in OtherMail) {
                if (row.document_type != (short)GALRIRIX.GARTARO.Data.MailOtherDS.document_enum.order) {
                    continue;
                }
                if (AddDocumentForOrder(row)) {
                    return true;
                }
            }
            return false;
        }

        private bool AddOtherDocs() {
            //Прочие документы
            foreach (var row in OtherMail) {
                if (row.document_type != (short)GALRIRIX.GARTARO.Data.MailOtherDS.document_enum.other) {
                    continue;
                }
                if (AddDocumentForOtherDoc(row)) {
                    return true;
                }
            }
            return false;
        }

        private bool AddAccount() {
            //Счета
            foreach (var row in Account) {
                if (AddDocumentForObject(row)) {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Transfer and DocFlow rows are skipped here; Transfer rows are picked up by AddTransfer,
        /// while DocFlow rows are indexed by neither adder.
        /// </summary>
        private bool AddAccountTransaction() {
            //Проводки
            foreach (var row in AccountTransaction) {
                if (row.transaction_type == (short) GALRIRIX.GARTARO.Data.AccountDS.transaction_type_enum.Transfer
                    || row.transaction_type == (short) GALRIRIX.GARTARO.Data.AccountDS.transaction_type_enum.DocFlow) {
                    continue;
                }
                if (AddDocumentForTransaction(row)) {
                    return true;
                }
            }
            return false;
        }

        private bool AddTransfer() {
            //Переводы
            foreach (var row in AccountTransaction) {
                if (row.transaction_type != (short) GALRIRIX.GARTARO.Data.AccountDS.transaction_type_enum.Transfer) {
                    continue;
                }
                if (AddDocumentForTransfer(row)) {
                    return true;
                }
            }
            return false;
        }

        private bool AddAssembly() {
            //Состав
            foreach (var row in AssemblyDates) {
                if (AddDocumentForObject(row)) {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Last adder in the list, so it runs only when every earlier adder finished without a
        /// stop.
        /// </summary>
        private bool AddAnalytics() {
            //Аналитические запросы
            foreach (var row in AnalyticsQuery) {
                if (AddDocumentForObject(row)) {
                    return true;
                }
            }
            return false;
        }
    }
}
