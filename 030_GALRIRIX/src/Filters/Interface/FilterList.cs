/*
 * A dictionary of NamedCustomDBFilter objects keyed by any object, raising ListChanged with Add or
 * Del when entries are added or removed through its methods.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using GALRIRIX.Common;

namespace GALRIRIX.Filters.Interface
{
	public sealed class FilterListTypeEvent
	{
		public const string Add = "Add";
		public const string Del = "Del";
	}


	public class FilterListEventArgs : EventArgs
	{
		private object key;
		private string listTypeEvent;

		public FilterListEventArgs(object key, string listTypeEvent)
		{
			this.key = key;
			this.listTypeEvent = listTypeEvent;
		}

		public object Key
		{
			get{ return key;}
		}
		public string FilterListTypeEvent
		{
			get{ return listTypeEvent; }
		}
	}

	public delegate void FilterListEventHandler(object sender, FilterListEventArgs e);

	public class FilterList : DictionaryBase
	{
		public event FilterListEventHandler ListChanged;
		
		public NamedCustomDBFilter this[ object key ] 
		{
			get  
			{
				return( (NamedCustomDBFilter) Dictionary[key] );
			}
			// Setting through the indexer raises no ListChanged, even when it adds a new key.
			set  
			{
				Dictionary[key] = value;
			}
		}

		public ICollection Keys
		{
			get { return( Dictionary.Keys ); }
		}

		public ICollection Values
		{
			get { return( Dictionary.Values ); }
		}

		/// <summary>
		/// A duplicate key throws from Dictionary.Add before the event is raised.
		/// </summary>
		public void Add( object key, NamedCustomDBFilter value )
		{
			Dictionary.Add( key, value );
			this.OnListChanged(key,FilterListTypeEvent.Add);
		}

		public bool Contains( object key )
		{
			return( Dictionary.Contains( key ) );
		}

		/// <summary>
		/// Raises Del even when the key was absent, because removing a missing key does nothing and
		/// does not throw.
		/// </summary>
		public void Remove( object key )
		{
			Dictionary.Remove( key );
			
			this.OnListChanged(key,FilterListTypeEvent.Del);
		}

		private void OnListChanged(object key,string listTypeEvent)
		{
			if(this.ListChanged!=null)
				this.ListChanged(this,new FilterListEventArgs(key,listTypeEvent));
		}
	}
}
