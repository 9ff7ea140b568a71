/*
 * Wraps an ArrayList for data binding through IBindingList and ITypedList, and holds back removals
 * so they can be committed or rolled back. Remove records each item in deletedItemsCollection.
 * With DeleteOnCommit set, the item stays in the list until CommitEvents takes it out. Otherwise
 * it is removed at once and RollbackEvents puts it back. Both calls clear the buffer, and each
 * removal or reinsertion they make raises ListChanged if handlers are attached. Add links each
 * BaseWrapper item back to this list so the item can later remove itself.
 */
namespace GALRIRIX.BLL
{
	using System;
	using System.ComponentModel;
	using System.Collections;


	[
	Serializable()
	]
	public class BLLList: ArrayList, IBindingList, ITypedList
	{
		/// <summary>
		/// containedType supplies the bound columns, and DeleteOnCommit chooses between deferred
		/// and immediate removal.
		/// </summary>
		public BLLList(System.Type containedType, bool DeleteOnCommit):base()
		{
			this.containedType=containedType;
			this.DeleteOnCommit=DeleteOnCommit;
		}

		/// <summary>
		/// Affects only later Remove, CommitEvents and RollbackEvents calls; entries already
		/// buffered are left as they are.
		/// </summary>
		public void DoDeleteOnCommit(bool DeleteOnCommit)
		{
			this.DeleteOnCommit=DeleteOnCommit;
		}

		public string GetListName(PropertyDescriptor[] listAccessors)
		{
			return String.Empty;
		}

		/// <summary>
		/// Columns come from containedType, not from the items, so an empty list still exposes its
		/// columns.
		/// </summary>
		public PropertyDescriptorCollection GetItemProperties(PropertyDescriptor[] listAccessors)
		{
			return TypeDescriptor.GetProperties(containedType);
		}

		private bool DeleteOnCommit;

		/// <summary>
		/// Backing delegate that Remove, CommitEvents and RollbackEvents invoke directly.
		/// </summary>
		private ListChangedEventHandler ListChangedEvent = null;

		public event ListChangedEventHandler ListChanged
		{
			// Synchronized makes add and remove lock on this instance.
			[System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add
			{
				this.ListChangedEvent+=value;
			}
			
			[System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove
			{
				this.ListChangedEvent-=value;
			}
		}

		/// <summary>
		/// Editing and removal are allowed; AllowNew is false and AddNew throws.
		/// </summary>
		bool IBindingList.AllowEdit
		{
			get
			{
				return true;
			}
		}
	
		bool IBindingList.AllowNew
		{
			get
			{
				return false;
			}
		}
	
		bool IBindingList.AllowRemove
		{
			get
			{
				return true;
			}
		}
	
		bool IBindingList.SupportsChangeNotification
		{
			get
			{
				return true;
			}
		}
	
		bool IBindingList.SupportsSearching
		{
			get
			{
				return false;
			}
		}
	
		bool IBindingList.SupportsSorting
		{
			get
			{
				return false;
			}
		}
	
		/// <summary>
		/// SupportsSorting and SupportsSearching are false, so every sort, index and find member
		/// throws NotSupportedException.
		/// </summary>
		bool IBindingList.IsSorted
		{
			get
			{
				throw new NotSupportedException();
			}
		}

		ListSortDirection IBindingList.SortDirection
		{
			get
			{
				throw new NotSupportedException();
			}
		}
	
		PropertyDescriptor IBindingList.SortProperty
		{
			get
			{
				throw new NotSupportedException();
			}
		}
	
		object IBindingList.AddNew()
		{
			throw new NotSupportedException();
		}
	
		void IBindingList.AddIndex(PropertyDescriptor property)
		{
			throw new NotSupportedException();
		}
	
		void IBindingList.ApplySort(PropertyDescriptor property, ListSortDirection direction)
		{
			throw new NotSupportedException();
		}
	
		int IBindingList.Find(PropertyDescriptor property, object key)
		{
			throw new NotSupportedException();
		}

		void IBindingList.RemoveIndex(PropertyDescriptor property)
		{
			throw new NotSupportedException();
		}
	
		void IBindingList.RemoveSort()
		{
			throw new NotSupportedException();
		}

		

		/// <summary>
		/// _index is the item's position before an immediate removal, or -1 for a deferred one
		/// whose position is looked up at commit.
		/// </summary>
		struct deletedItemInfo
		{
			public int _index;
			public object _item;

			public deletedItemInfo(int _index, object _item)
			{
				this._index=_index;
				this._item=_item;
			}
		}

		ArrayList deletedItemsCollection=new ArrayList();
		private System.Type containedType=typeof(object);

		/// <summary>
		/// Declared with new, so a call made through an ArrayList or IList reference runs the base
		/// Remove and skips buffering.
		/// </summary>
		public new void Remove(object o)
		{
			if(DeleteOnCommit)
			{
				deletedItemsCollection.Add(new deletedItemInfo(-1, o));
			}
			else
			{
				// If o is not in the list, ind is -1 and RemoveAt throws after the entry has
				// already been buffered.
				int ind=this.IndexOf(o);
				deletedItemsCollection.Add(new deletedItemInfo(ind, o));
				this.RemoveAt(ind);

				if(ListChangedEvent!=null)
				{
					ListChangedEvent(this, new ListChangedEventArgs(ListChangedType.ItemDeleted, ind));
				}
			}
		}

		/// <summary>
		/// Removes buffered items in the order they were recorded and looks each one up again,
		/// because earlier removals shift positions: for [A,B,C] with Remove(A) then Remove(C), A
		/// goes at 0, leaving [B,C], then C goes at 1.
		/// </summary>
		public void CommitEvents()
		{
			if(DeleteOnCommit)
			{
				for(int i=0; i<deletedItemsCollection.Count; i++)
				{
					deletedItemInfo o=(deletedItemInfo)deletedItemsCollection[i];
					int ind=this.IndexOf(o._item);
					this.RemoveAt(ind);

					if(ListChangedEvent!=null)
					{
						ListChangedEvent(this, new ListChangedEventArgs(ListChangedType.ItemDeleted, ind));
					}
				}
			}

			// In immediate mode commit only forgets the records.
			deletedItemsCollection.Clear();
		}

		/// <summary>
		/// Reinserts in reverse order so each recorded index matches the list as it was at that
		/// removal: [A,B,C], Remove(A) records 0, Remove(C) records 1; rollback inserts C at 1 and
		/// then A at 0.
		/// </summary>
		public void RollbackEvents()
		{
			if(!DeleteOnCommit)
			{
				for(int i=deletedItemsCollection.Count-1; i>=0; i--)
				{
					deletedItemInfo o=(deletedItemInfo)deletedItemsCollection[i];
					this.Insert(o._index, o._item);

					if(ListChangedEvent!=null)
					{
						ListChangedEvent(this, new ListChangedEventArgs(ListChangedType.ItemAdded, o._index));
					}
				}
			}

			// In deferred mode the items never left the list, so only the pending records are
			// dropped.
			deletedItemsCollection.Clear();
		}

		/// <summary>
		/// Items must be BaseWrapper: any other object makes bw null, and link throws before
		/// anything is added; no ListChanged is raised.
		/// </summary>
		public new void Add(object o)
		{
			BaseWrapper bw=o as BaseWrapper;

			bw.link(this);

			base.Add(o);

		}

	}
}
