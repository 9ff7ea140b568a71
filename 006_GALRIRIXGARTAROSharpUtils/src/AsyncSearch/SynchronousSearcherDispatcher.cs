/*
 * Runs the search synchronously inside the Conditions setter, on the caller's thread. The value is
 * stored and its revision bumped, then each portion goes to OnFindPortion with that revision
 * before the setter returns.
 */
using System;
using System.Collections.Generic;
using System.Collections;

namespace GALRIRIX.GARTARO.SharpUtils.AsyncSearch
{
    public class SynchronousSearcherDispatcher : Request, ISearcherDispatcher
    {
        Action<int, object> _on_find_portion;
        ISearcher m_searcher;
        #region ISearcherDispatcher Members
        public Action<int, object> OnFindPortion
        {
            get { return _on_find_portion; }
            set { _on_find_portion = value; }
        }
        public ISearcher Searcher
        {
            get { return m_searcher; }
            set { m_searcher = value; }
        }
        /// <summary>
        /// Источник данных запроса.
        /// </summary>
        public override object Conditions
        {
            set
            {
                base.Conditions = value;
                // Searcher and OnFindPortion must both be set before Conditions is assigned.
                IEnumerable res = Searcher.Find(value);
                foreach (object portion in res) OnFindPortion(Revision, portion);
            }
        }
        #endregion
    }
}
