using System;
using System.Collections;

namespace GALRIRIX.Common.Lists
{
	/// <summary>
	/// Read-only list view over any enumerable; every indexed access, IndexOf and Count
	/// re-enumerates the source, so each costs linear time.
	/// </summary>
	public class ListOverEnumerable : IList
	{
		internal IEnumerable _e;
		public ListOverEnumerable( IEnumerable e )
		{
			_e = e;
		}
		public bool IsFixedSize
		{
			// Gets a value indicating whether the IList has a fixed size.
			get
			{
				return false;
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
			return _e.GetEnumerator();
		}
		//Indexers:
		public object this[int index]
		{
			// Gets or sets the element at the specified index. 
			get
			{
                int i = 0;
				foreach ( object o in this )
				{
					if ( i == index ) return o;
						i ++;
				}
				throw new System.ArgumentOutOfRangeException();
			}
			// Writes and mutators below are ignored without error, matching IsReadOnly returning
			// true.
			set
			{
			}
		}
		// Determines the index of a specific item in the IList. 
		public int IndexOf(object v)
		{
			// Compares by reference, not by Equals.
			int i = 0;
			foreach ( object o in this )
			{
				if ( o == v ) return i;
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
		public int Add(object v)
		{
			return -1;
		}
		// Removes all items from the IList. 
		public void Clear()
		{
		}
		// Inserts an item to the IList at the specified index. 
		public void Insert(int index, object value)
		{
		}
		// Removes the first occurrence of a specific object from the IList. 
		public void Remove(object v)
		{
		}
		// Removes the IList item at the specified index. 
		public void RemoveAt(int index)
		{
		}
		
		public int Count
		{
			// Gets the number of elements contained in the ICollection.  (Inherited from ICollection.)
			get
			{
                int count = 0;

				foreach ( object o in this )
					count ++;
				return count;
			}
		}

		public bool IsSynchronized
		{
			get
			{
				return false;
			}
		}

		public object SyncRoot
		{
			get
			{
				return this;
			}
		}

		/// <summary>
		/// Writes as many items as the source yields starting at index; the array must have room
		/// for all of them.
		/// </summary>
		public void CopyTo(Array array, int index)
		{
			int i = index;
			foreach ( object o in this )
			{
				array.SetValue( o, i );
				i ++;
			}
		}
	}
}
