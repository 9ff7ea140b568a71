/*
 * Yields one page of an underlying sequence. The enumerator skips the first _pos items when it is
 * created or reset, then returns at most _max items; -1 for _max means no limit, and -1 for _pos
 * yields nothing. For pos 20 and max 10 it yields items 21 to 30.
 */
using System.Collections;

namespace GALRIRIX.Common.Lists
{
	public class PagedEnumerator : IEnumerator
	{
		protected IEnumerator _e;
		protected int _pos, _max;
		protected int _i;

		public PagedEnumerator( IEnumerator e, int pos, int max )
		{
			_e = e;
			_pos = pos;
			_max = max;
			InitFirst();
		}

		public object Current
		{
			get
			{
				return _e.Current;
			}
		}

		public void Reset()
		{
			_e.Reset();
			InitFirst();
		}

		private void InitFirst()
		{
			for (int skip = 0; skip < _pos; skip++)
			{
				if (!_e.MoveNext()) break;
			}
			_i = 0;
		}

		public bool MoveNext()
		{
			if ((_pos == -1) || ((_max != -1) && (_i >= _max)) )
				return false;
			_i ++;
			return _e.MoveNext();
		}
	}

	public class PagedEnumerable : IEnumerable
	{
		protected IEnumerable _e;
		protected int _pos, _max;
		public PagedEnumerable( IEnumerable e, int pos, int max )
		{
			_e = e;
			_pos = pos;
			_max = max;
		}
		
		public IEnumerator GetEnumerator()
		{
			return new PagedEnumerator( _e.GetEnumerator(), _pos, _max );
		}

		/// <summary>
		/// Counts the non-null items of the whole source, ignoring the page bounds.
		/// </summary>
		public int Count
		{
			get
			{
				PagedEnumerable e = new PagedEnumerable( _e, 0, -1 );
				int res = 0;
				foreach ( object o in e)
				{
					if ( o != null ) res ++;
				}
				return res;
			}
		}
	}
}
