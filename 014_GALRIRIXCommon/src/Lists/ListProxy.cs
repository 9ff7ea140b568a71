using System;
using System.Collections;

namespace GALRIRIX.Common.Lists
{
	/// <summary>
	/// Yields only the items of the inner enumerator that the filter accepts.
	/// </summary>
	public class FilteredEnumerator : IEnumerator
	{
		internal IEnumerator _enumerator;
		internal IObjectFilter _filter;
		public FilteredEnumerator( IEnumerator e, IObjectFilter filter )
		{
			_enumerator = e;
			_filter = filter;
		}
		
		public object Current
		{
			get
			{
				return _enumerator.Current;
			}
		}
		
		/// <summary>
		/// The inner enumerator advances first; skip_false_objects then moves it forward past
		/// rejected items, so Current is always an accepted item after a true result.
		/// </summary>
		public bool MoveNext()
		{
			return ( _enumerator.MoveNext() ) && skip_false_objects();
		}

		/// <summary>
		/// Reset positions the enumerator before the first item, so a following MoveNext
		/// yields the first accepted item.
		/// </summary>
		public void Reset()
		{
			_enumerator.Reset();
		}

		/// <summary>
		/// A null item is skipped like a rejected item, so items after a null are still
		/// reached.
		/// </summary>
		internal bool skip_false_objects()
		{
			object cur = this.Current;
			while ( true )
			{
				if ( cur != null && _filter.IsOkFor( cur ) )
					return true;

				if ( !_enumerator.MoveNext() )
					break;

				cur = _enumerator.Current;
			}
			return false;
		}
	}

	public class FilteredEnumerable : IEnumerable
	{
		internal IEnumerable _filteredEnumerable;
		internal IObjectFilter _filter;
		public FilteredEnumerable( IEnumerable e, IObjectFilter filter )
		{
			_filteredEnumerable = e;
			_filter = filter;
		}
		
		public IEnumerator GetEnumerator()
		{
			return new FilteredEnumerator( _filteredEnumerable.GetEnumerator(), _filter );
		}
	}

	/// <summary>
	/// Accepts objects whose type equals or derives from the given type. The item must not be null,
	/// since GetType is called on it.
	/// </summary>
	public class TypeFilter : IObjectFilter
	{
		internal Type _type;

		public TypeFilter(Type type)
		{
			_type = type;
		}
		
		public bool IsOkFor(object cur)
		{
			Type current = cur.GetType();
			// if cur is subclass of _type or if it's instance
			return current.IsSubclassOf( _type ) || current.IsInstanceOfType( _type ) || _type.IsAssignableFrom(current) || _type == current;
		}
	}

	/// <summary>
	/// Forwards every IList member to the wrapped list unchanged; subclasses add behaviour on top.
	/// </summary>
	public class ListProxy : IList
	{
		internal IList _list;
		public ListProxy( IList l )
		{
			_list = l;
		}
		public bool IsFixedSize
		{
			// Gets a value indicating whether the IList has a fixed size.
			get
			{
                return _list.IsFixedSize;
			}
		}
		public bool IsReadOnly
		{
			// Gets a value indicating whether the IList is read-only. 
			get
			{
				return _list.IsReadOnly;
			}
		}
		// Methods:
		public IEnumerator GetEnumerator()
		{
			// Returns an enumerator that can iterate through a collection. (Inherited from IEnumerable.)
			return _list.GetEnumerator();
		}
		//Indexers:
		public object this[int index]
		{
			// Gets or sets the element at the specified index. 
			get
			{
				return _list[index];
			}
			set
			{
				_list[index] = value;
			}
		}
		// Determines the index of a specific item in the IList. 
		public int IndexOf(object v)
		{
			return _list.IndexOf( v );
		}
		// Determines whether the IList contains a specific value. 
		public bool Contains(object v)
		{
            return _list.Contains( v );
		}
		// Adds an item to the IList. 
		public int Add(object v)
		{
			return _list.Add( v );
		}
		// Removes all items from the IList. 
		public void Clear()
		{
			_list.Clear();
		}
		// Inserts an item to the IList at the specified index. 
		public void Insert(int index, object value)
		{
			_list.Insert( index, value );
		}
		// Removes the first occurrence of a specific object from the IList. 
		public void Remove(object v)
		{
			_list.Remove( v );
		}
		// Removes the IList item at the specified index. 
		public void RemoveAt(int index)
		{
			_list.RemoveAt( index );
		}

		public int Count
		{
			// Gets the number of elements contained in the ICollection.  (Inherited from ICollection.)
			get
			{
				return _list.Count;
			}
		}
		public bool IsSynchronized
		{
			get
			{
				return _list.IsSynchronized;
			}
		}
		public object SyncRoot
		{
			get
			{
				return _list.SyncRoot;
			}
		}

		public void CopyTo(Array array, int index)
		{
			_list.CopyTo( array, index );
		}
	}
}
