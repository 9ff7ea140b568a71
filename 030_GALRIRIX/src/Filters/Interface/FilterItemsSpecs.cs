/*
 * Models one node of a tree of filter specifications for a table. Each node keeps its item specs
 * and its subfilters as linked lists with head and tail pointers, its child specifiers as a
 * sibling chain ordered by SubClassName, and a link to its parent. Fill flattens the tree into an
 * IFilterSpecificatorList: this node's items, then each child under a header line, then the
 * subfilters, and last every ancestor's items and subfilters without their children. Items reached
 * through a subfilter carry that subfilter's wrapper and an id prefixed by the subfilter names.
 */
using System;
using System.Collections;
using System.Data;
using System.Runtime.Serialization;
using GALRIRIX.Common;
using GALRIRIX.Common.DataMap;
using System.Collections.Generic;

namespace GALRIRIX.Filters.Interface
{
	#region FilterItemsSpecs
 	/// <summary>
 	/// Описание иерархии спецификаторов, а также подфильтров и фильтр-итемов,
 	/// и отношений между ними. 
 	/// </summary>
	[Serializable()]
	public class FilterItemsSpecs : IEnumerable
	{
		private ITableD				_Table;
		private FilterItemsSpecs	_parent;
		private FilterItemSpec		_first;
		private FilterItemSpec		_last;
		private SubFilter			_first_subfilter;
		private SubFilter			_last_subfilter;
		private string				_SubClassName;
		private FilterItemsSpecs	_first_subclass_filter;
		internal FilterItemsSpecs	_next_child;
		
		public ITableD Table 
		{
			get
			{	
				return _Table;
			}
		}

		/// <summary>
		/// Looks only at item specs, so a node with subfilters or children but no items still
		/// counts as empty.
		/// </summary>
		public bool Empty()
		{
		    return this._first == null;
		}
		/// <summary>
		/// Puts this node at the head of the parent's child chain, then swaps it past each
		/// following sibling whose name compares greater, which keeps the chain in descending
		/// string.CompareTo order. Example: adding "B" to A gives B, A; adding "AA" to C, B, A
		/// moves it past C and B and stops before A, giving C, B, AA, A. A sibling with an equal
		/// name stays behind the new node.
		/// </summary>
		private void attach(FilterItemsSpecs _parent)
		{
			this._parent = _parent;
			this._next_child = _parent._first_subclass_filter;
			_parent._first_subclass_filter = this;
			FilterItemsSpecs next = this._next_child;
			if (next != null && next.SubClassName.CompareTo(SubClassName) > 0)
			{
				this._next_child = next._next_child;
				_parent._first_subclass_filter = next;
				next._next_child = this;
				FilterItemsSpecs prev = next;
				for (next = this._next_child; next != null && next.SubClassName.CompareTo(SubClassName) > 0; next = this._next_child)
				{
					this._next_child = next._next_child;
					prev._next_child = next;
					next._next_child = this;
					prev = next;
				}
			}
		}
		/// <summary>
		/// Root node: it has no parent, and SubClassName stays null.
		/// </summary>
		public FilterItemsSpecs(ITableD _Table) 
		{
		    this._Table = _Table;
		}
		public FilterItemsSpecs(ITableD _Table,FilterItemsSpecs _parent,string _SubClassName) 
		{
		    this._Table = _Table;
			this._SubClassName = _SubClassName;
			attach(_parent);
		}
		/// <summary>
		/// The empty SubClassName makes attach move this node past every sibling with a non-empty
		/// name, to the end of the chain.
		/// </summary>
		public FilterItemsSpecs( ITableD _Table, FilterItemsSpecs _parent) 
		{
			this._SubClassName = "";
		    this._Table = _Table;
			attach(_parent);
		}

		
		public string SubClassName
		{
            get { return _SubClassName; }
		}
		
		/// <summary> Добавляет фильтр-итем в список.
		/// </summary>
		public void Add(FilterItemSpec spec)
		{
			if (_first == null) 
				_first = spec;
			spec._next = null;
			if (_last != null) 
				_last._next = spec;
			_last = spec;
		}
		
		public void AddSubFilter(SubFilter spec)
		{
			if (_first_subfilter == null) 
				_first_subfilter = spec;
			spec._next = null;
			if (_last_subfilter != null) 
				_last_subfilter._next = spec;
			_last_subfilter = spec;
		}

		public FilterItemsSpecs Parent 
		{
			get 
			{
				return _parent;
			}
		}
		#region Enumerators and enumerables

		public FilterItemsSpecsChildEnumerable SubClassSpecifiers
		{
			get
			{
				return new FilterItemsSpecsChildEnumerable(_first_subclass_filter);
			}
		}


		public SubFilterEnumerable SubFilters 
		{
			get 
			{
				return new SubFilterEnumerable(_first_subfilter);
			}
		}

		#endregion


		#region Filling filterform nodes


		#region Interface for filling tree

		public System.Collections.IEnumerator GetEnumerator() 
		{
			return new FilterItemSpecEnumerator(_first);
		}

		#endregion Interface for filling tree

		#region fill filter tree from specs
		
		/// <summary>
		/// Осуществляет заполнение формы нодами из таблицы <see cref="IFilterSpecificatorList"/>
		/// в соостветствии со спецификатором.
		/// </summary>
		/// <param name="list">Реализация <see cref="IFilterSpecificatorList"/></param>
		public void Fill(IFilterSpecificatorList list)
		{
			// Fills this node with its children first, then each ancestor in turn, nearest first,
			// without children.
			if (this == null)
				throw new System.Exception("спецификатор фильтра пустой!!!");
			fill_tree(list, 0, this, null, true, "");
			fill_parents(this.Parent, list);
		}

		/// <summary>
		/// <para>
		/// Метод обходит иерархию спецификаторов, для каждого
		/// родительского спецификатора добавляет все полля и подячейки (and <see cref="IFilterSpecificatorList"/>).
		/// </para>
		/// <para>
		/// Список полей заполняется как обычно, но без рекурсивного обхода дочерних спецификаторов.
		/// </para>
		/// </summary>
		/// <param name="s">Спецификатор, для которого нужно заполнение.</param>
		/// <param name="list">Реализация <see cref="IFilterSpecificatorList"/>.</param>
		private void fill_parents(FilterItemsSpecs s, IFilterSpecificatorList list)
		{
            for (FilterItemsSpecs special = s; special != null; special = special.Parent)
			{
				fill_tree(list, 0, special, null, false, "");
			}
		}
		/// <summary>
		/// Writes a header line with each child's SubClassName, not indented and with a null tag.
		/// It then fills that child in full two indent levels (8 spaces) deeper, the child's own
		/// children included.
		/// </summary>
		private void fill_tree(IFilterSpecificatorList list, int tab, FilterItemsSpecs specs, IWrapper wrapper, string id_prefix)
		{
			foreach(FilterItemsSpecs s in specs.SubClassSpecifiers)
			{
				list.AddSpecNode(s.SubClassName, null);
				fill_tree(list, tab + 2, s, wrapper, true, id_prefix);
			}
		}
		
		private void fill_subfilters(IFilterSpecificatorList list, int tab, FilterItemsSpecs specs, IWrapper wrapper, bool with_childs, string id_prefix)
		{
			string indent = new string(' ',tab*4);
			IWrapper sub_wrapper;
			string new_id_prefix;
			FilterItemsSpecs del;
			foreach(SubFilter sf in specs.SubFilters)
			{
				int new_tab = tab;
				// An unnamed subfilter gets no header and keeps its items at the same indentation.
				if (sf.SubfilterName.Length != 0)
				{
					list.AddSpecNode(indent+sf.SubfilterName,null);
					new_tab = new_tab + 2;
				}
				sub_wrapper = WrapperComposition.SafeCreate(sf, wrapper);
				// Builds the id prefix from the subfilter names: a top-level subfilter "Orders"
				// gives "Orders/", and a subfilter "Lines" inside it gives "Orders/Lines/".
				new_id_prefix = ( id_prefix.Length == 0 ) ? sf.SubfilterName+"/" : id_prefix+sf.SubfilterName+"/" ;

				FilterItemsSpecs spec = sf.Filters;
				if (spec == null)
				{
					throw new System.Exception(string.Format("спецификатор подфильтра \"{0}\" пустой!!!",sf.SubfilterName));
				}
				fill_tree(list, new_tab, spec, sub_wrapper, with_childs, new_id_prefix);
				// As Fill does for the top node, the subfilter's specification is followed by its
				// ancestors' items and subfilters, all under the subfilter's wrapper and prefix.
				for(del=spec.Parent;del!=null;del=del.Parent)
				{
					fill_tree(list, new_tab, del, sub_wrapper, false, new_id_prefix);
				}
			}

		}
		
		private void fill_tree(IFilterSpecificatorList list, int tab, FilterItemSpec field, IWrapper wrapper, bool with_childs, string id_prefix)
		{
			string indent = new string(' ',tab*4);
			// The line shows the indented title, while the tag's id joins prefix and title:
			// "Orders/" and "Sum" give "Orders/Sum".
			string s = (id_prefix.Length == 0) ? field.Title : id_prefix + field.Title ;
			list.AddSpecNode(indent+field.Title, new NodeTag(field,wrapper,s));
		}
		
		private void fill_leaves(IFilterSpecificatorList list, int tab, FilterItemsSpecs specs, IWrapper wrapper, bool with_childs, string id_prefix)
		{
			if (specs == null)
			{
				throw new System.Exception("спецификатор фильтра пустой!!!");
			}
			foreach(FilterItemSpec f in specs)
			{
				fill_tree(list, tab, f, wrapper, with_childs, id_prefix);
			}
		}
		
		/// <summary>
		/// The order for each node is items, then children when with_childs is true, then
		/// subfilters. The subfilters are filled with the same with_childs value.
		/// </summary>
		private void fill_tree(IFilterSpecificatorList list, int tab, FilterItemsSpecs specs, IWrapper wrapper, bool with_childs, string id_prefix)
		{
			if (specs == null)
			{
				throw new System.Exception("спецификатор фильтра пустой!!!");
			}
			fill_leaves(list, tab, specs, wrapper, with_childs, id_prefix);
			if (with_childs)
				fill_tree(list, tab, specs, wrapper, id_prefix);
			fill_subfilters(list, tab, specs, wrapper, with_childs, id_prefix);
		}
		#endregion fill filter tree from specs

		#endregion Filling Tree

		#region Serialization

		
		/// <summary>
		/// Writes every link field, so serializing one node brings along its parent, children,
		/// siblings and listed specs.
		/// </summary>
		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("_Table",_Table);
			info.AddValue("_parent",_parent);
			info.AddValue("_first",_first);
			info.AddValue("_last",_last);
			info.AddValue("_first_subfilter",_first_subfilter);
			info.AddValue("_last_subfilter",_last_subfilter);
			info.AddValue("_SubClassName",_SubClassName);
			info.AddValue("_first_subclass_filter",_first_subclass_filter);
			info.AddValue("_next_child",_next_child);
		}
		protected FilterItemsSpecs(SerializationInfo info, StreamingContext context):base()
		{
			_Table		= (ITableD)info.GetValue("_Table",typeof(ITableD));
			_parent		= (FilterItemsSpecs)info.GetValue("_parent",typeof(FilterItemsSpecs));
			_first		= (FilterItemSpec)info.GetValue("_first",typeof(FilterItemSpec));
			_last		= (FilterItemSpec)info.GetValue("_last",typeof(FilterItemSpec));
			_first_subfilter		= (SubFilter)info.GetValue("_first_subfilter",typeof(SubFilter));
			_last_subfilter		= (SubFilter)info.GetValue("_last_subfilter",typeof(SubFilter));
			_SubClassName	= info.GetString("_SubClassName");
			_first_subclass_filter		= (FilterItemsSpecs)info.GetValue("_first_subclass_filter",typeof(FilterItemsSpecs));
			_next_child		= (FilterItemsSpecs)info.GetValue("_next_child",typeof(FilterItemsSpecs));
		}

		#endregion

	}
	#endregion
}
