/*
 * Holds the search request that SearchThread workers poll. Init makes this object their source,
 * which starts their threads, and each Conditions change bumps the revision they watch.
 */
using System;

namespace GALRIRIX.GARTARO.SharpUtils.AsyncSearch
{
    public class AsynchronousDispatcher : Request, IRevisionedRequestDispatcher, IDisposable
    {
        SearchThreads threads;

        /// <summary>
        /// Leaves threads unset until a subclass calls Init, so OnFindPortion and Dispose can only
        /// be used after that.
        /// </summary>
        public AsynchronousDispatcher() { }
        public AsynchronousDispatcher(params SearchThread[] threads)
        {
            Init(threads);
        }
        protected void Init(params SearchThread[] threads)
        {
            Init(new SearchThreads(threads));
        }
        protected void Init(SearchThreads threads)
        {
            this.threads = threads;
            this.threads.RequestToListenTo = this;
        }
        public Action<int,object> OnFindPortion { set { threads.OnFindPortion = value; } }

        public void Dispose()
        {
            threads.Dispose();
        }
    }
}
