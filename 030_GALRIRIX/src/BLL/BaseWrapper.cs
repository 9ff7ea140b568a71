/*
 * Base for list items that can take themselves out of the BLLList that linked them, registering
 * that list first with a transaction that implements ITransactionForCollectionLists.
 */
using System;

namespace GALRIRIX.BLL
{
	[
	Serializable()
	]
	public class BaseWrapper
	{
		private BLLList _collection;

		/// <summary>
		/// Set by BLLList.Add; a later link replaces the earlier one.
		/// </summary>
		public void link(BLLList collection)
		{
			this._collection=collection;
		}

		public void NotifyDelete(ITransaction it)
		{
			if(this._collection!=null)
			{
				if(typeof(ITransactionForCollectionLists).IsAssignableFrom(it.GetType()))
				{
					ITransactionForCollectionLists itcl=(ITransactionForCollectionLists)it;

					itcl.RegisterList(this._collection);
				}

				this._collection.Remove(this);
			}
				
		}

		public void NotifyDelete()
		{
			if(this._collection!=null)
			{
				this._collection.Remove(this);
			}
		}
	}
}
