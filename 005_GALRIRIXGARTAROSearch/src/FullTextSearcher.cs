/*
 * Runs full-text searches on a background thread against two Lucene-based indexes, one of files
 * and one of objects, and turns the hits into display groups. Callers post requests with Enqueue,
 * which keeps only the newest. OnDoWork waits until input has been quiet for a moment, then
 * searches each requested group and stores the combined groups in Result. The queue is shared
 * between the caller's thread and the worker, and every access to it locks it. StartSearch,
 * EndSearch and ErrorSearch are raised on the worker thread, so handlers that touch UI must
 * marshal back themselves.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Threading;
using Lucene.Net.Documents;
using log4net;

namespace GALRIRIX.GARTARO.Search
{
    public class FullTextSearcher : BackgroundWorker
    {
        /// <summary>
        /// Quiet period in milliseconds after the last Enqueue before a non-empty, changed query is
        /// searched.
        /// </summary>
        private const int SLEEP_TIME = 700;

        private Queue<SearchArgs> queue = new Queue<SearchArgs>();
        private SearchArgs lastQuery = null;

        private FileSearcher fsSearcher;
        private ObjectSearcher oSearcher;

        private string dir_fm;

        private DateTime lastDateTime = DateTime.Now;

        public List<SearchGroup> Result { get; private set; }
        public bool IsNotValidRequest { get; private set; }
        public bool IsFSError { get; private set; }
        public bool IsDBError { get; private set; }

        /// <summary>
        /// A single failed source leaves this false; it is true only when both IsFSError and
        /// IsDBError are set.
        /// </summary>
        public bool IsError
        {
            get
            {
                return IsFSError && IsDBError;
            }
        }

        public event EventHandler StartSearch;
        public event EventHandler EndSearch;
        public event EventHandler ErrorSearch;

        private static log4net.ILog LOG = log4net.LogManager.GetLogger(typeof(FullTextSearcher));

        public FullTextSearcher(string dir_fm, string dir_index)
        {
            this.dir_fm = dir_fm;
            fsSearcher = new FileSearcher(dir_index);
            // The object index sits in a sibling Objects folder: for dir_index idx\Files this path
            // is idx\Files\..\Objects, which resolves to idx\Objects.
            oSearcher = new ObjectSearcher(dir_index + "\\..\\Objects");
        }

        private bool IsSearch
        {
            get
            {
                lock (queue)
                {
                    return queue.Count > 0;
                }
            }
        }

        /// <summary>
        /// Peek needs a non-empty queue. OnDoWork reads this only after IsSearch returned true, and
        /// Enqueue replaces rather than removes, so the count stays at least one until Dequeue.
        /// </summary>
        private bool IsSearchEmptyOrRetry
        {
            get
            {
                SearchArgs arg;

                lock (queue)
                {
                    arg = queue.Peek();
                    // Empty queries and repeats of the last dequeued query skip the quiet-period
                    // wait and are handled at once.
                    return string.IsNullOrEmpty(arg.Query) || (lastQuery != null && arg.Query == lastQuery.Query);
                }
            }
        }

        public void Enqueue(SearchArgs arg)
        {
            lock (queue)
            {
                // Clearing before enqueueing keeps at most one pending request, so rapid typing
                // collapses to the latest text. The timestamp restarts the quiet period.
                queue.Clear();
                queue.Enqueue(arg);
                lastDateTime = DateTime.Now;
            }
        }

        private SearchArgs Dequeue()
        {
            lock (queue)
            {
                // Remembered so the next request can be recognised as a repeat.
                lastQuery = queue.Dequeue();

                return lastQuery;
            }
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            try
            {
                // Runs any DoWork handlers before the search loop.
                base.OnDoWork(e);

                // Loops while requests keep arriving, so text typed during a search is picked up
                // without restarting the worker. EndSearch is raised once per dequeued request.
                while (IsSearch)
                {
                    if (!IsSearchEmptyOrRetry)
                    {
                        // Polls in 100 ms steps until SLEEP_TIME has passed since the latest
                        // Enqueue. Example: requests at 0 ms and 300 ms mean the search starts no
                        // earlier than 1000 ms, and a newer Enqueue during the wait pushes it
                        // further.
                        while ((DateTime.Now - lastDateTime).TotalMilliseconds < SLEEP_TIME)
                            Thread.Sleep(100);
                    }

                    var arg = Dequeue();

                    if (null != arg || !string.IsNullOrEmpty(arg.Query))
                    {
                        OnStartSearch();

                        var list = new List<SearchGroup>();
                        // Each requested group is searched separately, and its display groups are
                        // appended in the order of arg.Groups.
                        foreach (var group in arg.Groups)
                        {
                            list.AddRange(Find(arg.Query, group));
                        }

                        Result = list;
                    }

                    OnEndtSearch();
                }
            }
            catch (Exception exp)
            {
                // Any unhandled failure is logged and raises ErrorSearch, which ends the loop for
                // this run; any pending request stays queued.
                LOG.Error(exp);
                OnError();
            }
        }

        private List<SearchGroup> Find(string query, SearchResultGroup group)
        {
            DateTime t1;
            // Flags are reset on every call, so after a multi-group request they reflect only the
            // last group searched.
            IsFSError = IsDBError = IsNotValidRequest = false;
            if (string.IsNullOrEmpty(query)) return new List<SearchGroup>();

            t1 = DateTime.Now;
            List<ISearchResult> list_files = null;
            List<ISearchResult> list_objects = null;
            try
            {
                // If the file search throws, the object search is not attempted and both lists
                // stay null, which becomes an empty result below.
                list_files = FindFSFile(query, group);
                list_objects = oSearcher.Find(query, group);
            }
            catch (Lucene.Net.QueryParsers.ParseException e)
            {
                LOG.Error("Некорректный запрос", e);
                IsNotValidRequest = true;
            }
            catch (Exception e)
            {
                LOG.Error("Ошибка при поиске по ФХ", e);
                IsFSError = true;
            }

            DateTime t3 = DateTime.Now;
            LOG.DebugFormat("Search count docs {0}", list_files == null ? 0 : list_files.Count);
            LOG.DebugFormat("Search times: {0} ({1})", t3 - t1, query);

            var t4 = DateTime.Now;
            // Null lists are replaced by empty ones, so file and object hits are merged into one
            // list before grouping.
            var result_list = CreateSearchGroups((list_files ?? new List<ISearchResult>()).Concat(list_objects ?? new List<ISearchResult>()).ToList(), group);
            var t5 = DateTime.Now;

            LOG.DebugFormat("Create results: {0}", t5 - t4);

            return result_list;
        }

        private List<SearchGroup> CreateSearchGroups(List<ISearchResult> list, SearchResultGroup group)
        {
            List<SearchGroup> result_list = CreateGroup(list);
            // With zero or one group there is nothing to summarise, so no Top5 group is added.
            if (result_list.Count <= 1) return result_list;

            // Example: with group All and hits in two groups, the result is Top5 followed by the
            // per-group lists, ordered by group value.
            List<SearchGroup> list2 = CreateTop5(list, group);
            return list2.Concat(result_list).ToList();
        }

        private List<ISearchResult> FindFSFile(string query, SearchResultGroup group)
        {
            List<DocumentBase> list = null;
            // For All, the file index is queried once for Documents and once for DialogPhrase (folders) and
            // the results joined.
            if (group != SearchResultGroup.All) list = fsSearcher.Find(query, group);
            else {
                list = new List<DocumentBase>();
                list.AddRange(fsSearcher.Find(query, SearchResultGroup.Documents));
                list.AddRange(fsSearcher.Find(query, SearchResultGroup.DialogPhrase));
            }

            return list.Cast<ISearchResult>().ToList();
        }

        private List<SearchGroup> CreateTop5(List<ISearchResult> list, SearchResultGroup group)
        {
            if (group != SearchResultGroup.All) return new List<SearchGroup>();

            // Ranks hits across all groups by Score; ties keep their earlier order because
            // OrderByDescending is stable.
            var top5 = list.OrderByDescending(r => r.Score).Take(5).ToList();
            if (top5.Count > 0) return CreateGroup(top5, SearchResultGroup.Top5);
            return new List<SearchGroup>();
        }

        private List<SearchGroup> CreateGroup(List<ISearchResult> list)
        {
            var list2 = new List<SearchGroup>();

            if (null != list)
            {
                // Groups are ordered by the enum value, which fixes their display order.
                var groups = list.GroupBy(f => f.Group).OrderBy(g => g.Key);

                foreach (var currentGroup in groups)
                {
                    list2.AddRange(CreateGroup(currentGroup.ToList(), currentGroup.Key));
                }
            }

            return list2;
        } 

        private List<SearchGroup> CreateGroup(List<ISearchResult> list, SearchResultGroup group)
        {
            var list2 = new List<SearchGroup>();
            var descriptionsList = new List<SearchResultBase>();

            foreach (var item in list)
            {
                // Items that are neither DocumentBase nor ObjectBase are dropped, but the group is
                // still created, possibly empty.
                if (item is DocumentBase) descriptionsList.Add(CreateSearchResult((DocumentBase)item));
                if (item is ObjectBase) descriptionsList.Add(CreateSearchResult((ObjectBase)item));
            }

            list2.Add(new SearchGroup(group, descriptionsList));

            return list2;
        }

        private SearchResult CreateSearchResult(DocumentBase doc)
        {
            return new SearchResult(fsSearcher, doc, dir_fm);
        }

        private SearchObjectResult CreateSearchResult(ObjectBase doc)
        {
            // Builds the result from three stored fields of the Lucene document plus the hit
            // score.
            return new SearchObjectResult(doc.Document.GetField(LuceneBaseWorker.ShowField).StringValue(), doc.Document.GetField(LuceneBaseWorker.TypeField).StringValue(), doc.Document.GetField(LuceneBaseWorker.IdField).StringValue(), doc.Score);
        }

        private void OnStartSearch()
        {
            if (StartSearch != null) StartSearch(this, new System.EventArgs());
        }

        private void OnEndtSearch()
        {
            if (EndSearch != null) EndSearch(this, new System.EventArgs());
        }

        private void OnError()
        {
            if (ErrorSearch != null) ErrorSearch(this, new System.EventArgs());
        }
    }
}
