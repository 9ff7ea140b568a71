/*
 * Enumerators over the singly linked lists used by FilterItemsSpecs: item specs linked through
 * _next, child specifiers through _next_child and subfilters through _next, plus the NodeTag
 * carried by tree nodes. Each enumerator starts before its first node, with Current null. The
 * first MoveNext moves to the node given to the constructor and each later call follows the link,
 * so the list is read live through its links. Reset returns to before the first node.
 */
using System.Collections;

namespace GALRIRIX.Filters.Interface
{
	#region FilterItemSpec

	#region FilterItemSpecEnumerator : IEnumerator
	/// <summary>
	/// Перечислитель. Обходит список фильтр-итемов.
	/// Используется в <see cref="FilterItemsSpecs"/>.
	/// </summary>
	public class FilterItemSpecEnumerator : IEnumerator 
	{
		private FilterItemSpec   _first;
		private FilterItemSpec   _current;

		public FilterItemSpecEnumerator(FilterItemSpec _first) 
		{
			this._first = _first;
			this._current = null;
		}
		#region IEnumerator

		public object Current 
		{
			get 
			{
				return _current;
			}
		}
		public void Reset()
		{
			_current = null;
		}

		public bool MoveNext()
		{
			// For a list A then B: the first call gives A and true, the second gives B and true,
			// the third gives null and false.
			_current = (_current==null)? _first : _current._next;
			return _current!=null;
		}
		#endregion
	}
	#endregion FilterItemSpecEnumerator : IEnumerator

	#endregion FilterItemSpecEnumerator

	#region FilterItemsSpecs

	#region FilterItemsSpecsChildEnumerator : IEnumerator
	/// <summary>
	/// Перечислитель. Обходит список дочерних спецификаторов.
	/// Используется в <see cref="FilterItemsSpecs"/>.
	/// </summary>
	public class FilterItemsSpecsChildEnumerator : IEnumerator 
	{
		private FilterItemsSpecs   _first;
		private FilterItemsSpecs   _current;

		public FilterItemsSpecsChildEnumerator(FilterItemsSpecs _first) 
		{
			this._first = _first;
			this._current = null;
		}
		#region IEnumerator

		public object Current 
		{
			get 
			{
				return _current;
			}
		}
		public void Reset()
		{
			_current = null;
		}

		public bool MoveNext()
		{
			// Follows _next_child, the sibling chain that attach in FilterItemsSpecs keeps ordered
			// by SubClassName.
			_current = (_current==null)? _first : _current._next_child;
			return _current!=null;
		}
		#endregion
	}

	#endregion FilterItemsSpecsChildEnumerator : IEnumerator

	#region FilterItemsSpecsChildEnumerable : IEnumerable
	/// <summary>
	/// Реализация <see cref="IEnumerable"/>.
	/// Возвращает обходчик <see cref="FilterItemsSpecsChildEnumerator"/>,
	/// выполняющий обход списка подклассов.
	/// </summary>
	public class FilterItemsSpecsChildEnumerable : IEnumerable 
	{
		private FilterItemsSpecs   _first;
		public FilterItemsSpecsChildEnumerable(FilterItemsSpecs _first) 
		{
			this._first = _first;
		}
		#region IEnumerable

		/// <summary>
		/// Returns a fresh enumerator on each call, so several loops over one list don't share a
		/// position.
		/// </summary>
		public IEnumerator GetEnumerator()
		{
			return new FilterItemsSpecsChildEnumerator(_first);
		}
		#endregion
	}
	#endregion FilterItemsSpecsChildEnumerable : IEnumerable

	#endregion FilterItemsSpecsChildEnumerator

	#region SubFilter

	#region SubFilterEnumerator : IEnumerator

	/// <summary>
	/// Перечислитель. Обходит список подфильтров.
	/// Используется в <see cref="FilterItemsSpecs"/>.
	/// </summary>
	public class SubFilterEnumerator : IEnumerator 
	{
		private SubFilter   _first;
		private SubFilter   _current;

		public SubFilterEnumerator(SubFilter _first) 
		{
			this._first = _first;
			this._current = null;
		}
		#region IEnumerator

		public object Current 
		{
			get 
			{
				return _current;
			}
		}
		public void Reset()
		{
			_current = null;
		}

		public bool MoveNext()
		{
            _current = (_current == null) ? _first : _current._next;
			return _current!=null;
		}
		#endregion
	}

	#endregion SubFilterEnumerator : IEnumerator

	#region  SubFilterEnumerable : IEnumerable
	/// <summary>
	/// Реализация <see cref="IEnumerable"/>
	/// Возвращает обходчик <see cref="SubFilterEnumerator"/>,
	/// выполняющий обход списка подфильтров.
	/// </summary>
	public class SubFilterEnumerable : IEnumerable 
	{
		private SubFilter   _first;
		public SubFilterEnumerable(SubFilter _first) 
		{
			this._first = _first;
		}
		#region IEnumerable

		public IEnumerator GetEnumerator()
		{
			return new SubFilterEnumerator(_first);
		}
		#endregion
	}

	#endregion SubFilterEnumerable : IEnumerable

	#endregion SubFilter

	#region NodeTag

	/// <summary>
	/// Служит тэгом. Добавляется в <see cref="IFilterSpecificatorList"/>-e
	/// Используется в <see cref="FilterItemsSpecs"/>.
	/// </summary>
	public class NodeTag
	{
		/// <summary>
		/// The spec behind a tree node, stored with the wrapper of the subfilter it was reached
		/// through and the path-like id that fill_tree builds, such as "Orders/Sum".
		/// </summary>
		public FilterItemSpec ItemSpec;
		public GALRIRIX.Common.IWrapper wrapper;
		public string id = "";

		public NodeTag(FilterItemSpec ItemSpec,GALRIRIX.Common.IWrapper wrapper, string id)
		{
			this.ItemSpec=ItemSpec;
			this.wrapper = wrapper;
			this.id = id;
		}
	}

	#endregion NodeTag

}
