/*
 * Runs one background search loop per instance. It checks its source request at most every 500 ms,
 * copies new conditions into itself and calls the Searcher. Between checks it hands out one result
 * portion per pass through OnFindPortion, tagged with the copied revision. Setting
 * RequestToListenTo starts the thread, and Dispose stops the loop and disposes the searcher.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Collections;

namespace GALRIRIX.GARTARO.SharpUtils.AsyncSearch
{
    using GALRIRIX.GARTARO.SharpUtils.Enumeration;
    public class SearchThread : Request, IRevisionedDispatcher, ISearcherDispatcher, IDisposable, IState
    {
        /// <summary>
        /// Minimum gap in milliseconds between two checks of the source for a new revision.
        /// </summary>
        private const int PortionTimeOut = 500;
        /// <summary>
        /// Set by Dispose; the worker only sees it at the top of its next pass.
        /// </summary>
        bool finish_work = false;
        Thread thread = null;
        EventHandler OnEndSearchEvent = null;
        IRevisionedRequest search_source;
        DateTime? last_source_requested_datetime = null;
        ISearcher _searcher;
        Action<int, object> _on_find_portion;
        public ISearcher Searcher
        {
            get { return _searcher; }
            set { _searcher = value; }
        }
        public Action<int, object> OnFindPortion
        {
            get { return _on_find_portion; }
            set { _on_find_portion = value; }
        }
        public event EventHandler EndSearchEvent
        {
            add
            {
                EventHandler handler = OnEndSearchEvent;
                EventHandler prev_handler;
                // Lock-free subscribe: if another thread replaced the delegate between the read
                // and the exchange, CompareExchange returns that value and the combine is retried
                // on it.
                do
                {
                    prev_handler = handler;
                    EventHandler newhandler = (EventHandler)Delegate.Combine(prev_handler, value);
                    handler = Interlocked.CompareExchange(ref OnEndSearchEvent, newhandler, prev_handler);
                } while (handler != prev_handler);
            }
            remove
            {
                EventHandler handler = OnEndSearchEvent;
                EventHandler prev_handler;
                do
                {
                    prev_handler = handler;
                    EventHandler newhandler = (EventHandler)Delegate.Remove(prev_handler, value);
                    handler = Interlocked.CompareExchange(ref OnEndSearchEvent, newhandler, prev_handler);
                } while (handler != prev_handler);
            }
        }
        /// <summary>
        /// IRevisionedRequestDispatcher
        /// </summary>
        public IRevisionedRequest RequestToListenTo
        {
            set
            {
                search_source = value;
                // The thread is created once; later assignments only swap the source that the
                // running loop reads.
                if (thread == null) 
                {
                    thread = new Thread(Worker);
                    thread.Priority = ThreadPriority.BelowNormal;
                    thread.Start();
                }
            }
        }
        public SearchThread()
        {
            State = State.Start;
        }
        public SearchThread(ISearcher searcher)
        {
            Searcher = searcher;
            State = State.Start;
        }
        protected bool BeginSearch()
        {
            // The first call stamps the current time, so it always returns Wait. Example: calls at
            // 0, 200 and 520 ms give Wait, Wait, then a source check at 520, and the next check
            // can come no sooner than 1020.
            if (!last_source_requested_datetime.HasValue)
            {
                last_source_requested_datetime = DateTime.Now;
            }
            DateTime now = DateTime.Now;
            double time_elapsed = (now - last_source_requested_datetime.Value).TotalMilliseconds;
            // проверяем не пора ли начинать искать и не прошло ли слишком мало-времени с момента предыдущего запроса
            if (time_elapsed < PortionTimeOut)
            {
                State = State.Wait;
                return false;
            }
            // пора начинать поиск
            last_source_requested_datetime = now;
            // This object is the copy target, so on success its own Conditions and Revision hold
            // the source's values.
            bool res = search_source.TryToCopyToIfNewer(this);
            if (res)
            {
                State = State.Started;
            }
            return res;
        }
        void Worker()
        {
            using (DisposingEnumerator resultEnumerator = new DisposingEnumerator())
            {
                while (!finish_work)
                {
                    // A new revision takes priority. Between checks, or when nothing newer exists,
                    // the loop advances the current result by one portion.
                    if (BeginSearch())
                    {
                        resultEnumerator.Dispose();
                        // Runs on the worker thread, so Searcher must be assigned before a new
                        // revision is copied.
                        IEnumerable enumerable = Searcher.Find(Conditions);
                        State = State.GotResult;
                        resultEnumerator.SetCollection(enumerable);
                    }
                    else if (!resultEnumerator.IsEnumeratorFinished)
                    {
                        State = State.NextPortion;
                        object obj = resultEnumerator.GetNextInCollection();
                        // A null item is taken as the end of the results.
                        if (obj == null)
                        {
                            State = State.Done;
                            if (OnEndSearchEvent != null) OnEndSearchEvent(this, null);
                        }
                        else
                        {
                            State = State.OnPortion;
                            if (OnFindPortion != null)
                            {
                                // Passing Revision lets the receiver tell portions of an older
                                // request from current ones. EndSearchEvent also fires after every
                                // delivered portion, not only at the end.
                                OnFindPortion(Revision, obj);
                                if (OnEndSearchEvent != null) OnEndSearchEvent(this, null);
                            }
                        }
                        
                    }

                }
            }
        }
        public void Dispose()
        {
            // Returns without waiting for the thread. The loop exits at its next pass, and leaving
            // its using block disposes the result enumerator.
            finish_work = true;
            Searcher.Dispose();
        }

        State _state;
        public State State
        {
            get { return _state; }
            set {_state = value ;}
        }
    }
}
