using System;
using System.Collections;

namespace GALRIRIX.Common.Lists
{
	/// <summary>
	/// Wraps each item as it is reached; Current holds the last wrapped value and is not cleared by
	/// Reset.
	/// </summary>
	public class WrappedEnumerator : IEnumerator
	{
		protected object WrappedCurrent;
		protected IEnumerator _e;
		protected IWrapper _wrapper;

		public IEnumerator GetEnumerator()
		{
			return this;
		}

		public WrappedEnumerator( IEnumerator e, IWrapper w )
		{
			_e = e;
			_wrapper = w;
		}
		
		public object Current
		{
			get
			{
				return WrappedCurrent;
			}
		}
		
		public void Reset()
		{
			_e.Reset();
		}
        
		public bool MoveNext()
		{
			if ( !_e.MoveNext() ) return false;
			WrappedCurrent = _wrapper.Wrap( _e.Current );
			return true;
		}
	}

	public class WrappedEnumerable : IEnumerable
	{
		protected IEnumerable _e;
		protected IWrapper _wrapper;
		public IEnumerator GetEnumerator()
		{
			return new WrappedEnumerator( _e.GetEnumerator(), _wrapper );
		}
		public WrappedEnumerable( IEnumerable e, IWrapper w )
		{
			_e = e;
			_wrapper = w;
		}

		/// <summary>
		/// With no wrapper the source is returned as is, avoiding an extra layer.
		/// </summary>
		static public IEnumerable SafeCreate(IEnumerable e, IWrapper w)
		{
			if (w != null)
				return new WrappedEnumerable(e, w);
			else
				return e;
		}
	}

	/// <summary>
	/// Read-only style view that wraps each item on read; count and synchronisation come from the
	/// underlying list.
	/// </summary>
	public class WrappedList : IList
	{
		protected IWrapper _w;
		protected IList _l;

		public WrappedList( IList l, IWrapper w )
		{
			_l = l;
			_w = w;
		}

		public bool IsFixedSize
		{
			// Gets a value indicating whether the IList has a fixed size.
			get
			{
				return _l.IsFixedSize;
			}
		}
		public bool IsReadOnly
		{
			// Gets a value indicating whether the IList is read-only. 
			get
			{
				return true;
			}
		}
		// Methods:;
		public IEnumerator GetEnumerator()
		{
			// Returns an enumerator that can iterate through a collection. (Inherited from IEnumerable.)
			return new WrappedEnumerator(_l.GetEnumerator(), _w);
		}

		#region "IList methods"

		//Indexers:
		public object this[int index]
		{
			// Gets or sets the element at the specified index. 
			get
			{
				return _w.Wrap(_l[index]);
			}
			set
			{
			}
		}

		// Determines the index of a specific item in the IList. 
		public int IndexOf(object v)
		{
			int i = 0;
			foreach ( object o in _l )
			{
				// Items from the underlying list are wrapped once before the reference comparison.
				if ( _w.Wrap(o) == v ) return i;
				i ++;
			}
			return -1;
		}

		// Determines whether the IList contains a specific value. 
		public bool Contains(object v)
		{
            return ( this.IndexOf( v ) != -1 );
		}

		// Adds an item to the IList. 
		public int Add (object v)
		{
			return -1;
		}
		// Removes all items from the IList. 
		public void Clear ()
		{
		}
		// Inserts an item to the IList at the specified index. 
		public void Insert (int index, object value)
		{
		}
		// Removes the first occurrence of a specific object from the IList. 
		public void Remove (object v)
		{
		}
		// Removes the IList item at the specified index. 
		public void RemoveAt (int index)
		{
		}
		#endregion

		public int Count
		{
			// Gets the number of elements contained in the ICollection.  (Inherited from ICollection.)
			get
			{
				return _l.Count;
			}
		}
		public bool IsSynchronized
		{
			get
			{
				return _l.IsSynchronized;
			}
		}

		public object SyncRoot
		{
			get
			{
				return _l.SyncRoot;
			}
		}

		/// <summary>
		/// Reads the underlying list directly, so each item is wrapped once.
		/// </summary>
		public void CopyTo(Array array, int index)
		{
			int i = index;
			foreach ( object o in _l )
			{
				array.SetValue( _w.Wrap(o), i );
				i ++;
			}
		}
	}
}
