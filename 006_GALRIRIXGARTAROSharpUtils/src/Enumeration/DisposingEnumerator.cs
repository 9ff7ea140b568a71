/*
 * Walks a non-generic IEnumerable one item at a time and disposes the collection and its
 * enumerator whenever they are replaced or used up. SetCollection starts a walk, and
 * GetNextInCollection then yields items until MoveNext fails. At that point it disposes and
 * returns null, so a null item and the end of the walk look alike to the caller.
 */
using System;
using System.Collections.Generic;
using System.Collections;

namespace GALRIRIX.GARTARO.SharpUtils.Enumeration
{
    class DisposingEnumerator : IDisposable
    {
        IEnumerable _collection;
        IEnumerator _enumerator;

        #region IDisposable Members
        public void Dispose()
        {
            // The finally clears each field even if its Dispose throws.
            try
            {
                IDisposable d = _collection as IDisposable;
                if (d != null) d.Dispose();
            }
            finally
            {
                _collection = null;
            }
            try
            {
                IDisposable d = _enumerator as IDisposable;
                if (d != null) d.Dispose();
            }
            finally
            {
                _enumerator = null;
            }
        }
        #endregion

        public void SetCollection(IEnumerable e)
        {
            // Drops any earlier collection first, so a null argument leaves the walk finished.
            Dispose();
            if (e != null)
            {
                _collection = e;
                _enumerator = _collection.GetEnumerator();
                if (_enumerator == null) Dispose();
            }
        }

        public bool IsEnumeratorFinished
        {
            get{return _collection==null||null==_enumerator;}
        }
        public object GetNextInCollection()
        {
            if (_collection!=null&&_enumerator!=null && _enumerator.MoveNext())
            {
                return _enumerator.Current;
            }
            Dispose();
            return null;
        }
    }
}
