/*
 * Passes one setting to a fixed set of SearchThread objects: the source request, the portion
 * callback, or disposal. The sequence is stored as given and enumerated again on every call.
 */
using System;
using System.Collections.Generic;

namespace GALRIRIX.GARTARO.SharpUtils.AsyncSearch
{
    public class SearchThreads:IRevisionedDispatcher
    {
        IEnumerable<SearchThread> threads;
        public SearchThreads(IEnumerable<SearchThread> threads)
        {
            this.threads = threads;
        }
        #region IRevisionedDispatcher Members

        public IRevisionedRequest RequestToListenTo
        {
            set { foreach (SearchThread thread in threads) thread.RequestToListenTo = value; }
        }

        public void Dispose()
        {
            foreach (SearchThread thread in threads) thread.Dispose();
        }

        #endregion

        public Action<int, object> OnFindPortion
        {
            set { foreach (SearchThread thread in threads) thread.OnFindPortion = value; }
        }
    }
}
