/*
 * Declares the abstract bases for filter item specifications and filter items, plus the list
 * interface that receives tree nodes. A FilterItemSpec appends itself to the FilterItemsSpecs
 * passed to its constructor, which links it through _next, and it creates the filter item and the
 * editor for its field. CustomFilterItem keeps an is-filled flag and leaves the description, the
 * where condition and the parameters to subclasses. Each base serializes only its own field, so
 * subclasses add theirs by overriding GetObjectData.
 */
using System;
using System.Collections;
using System.Runtime.Serialization;
using GALRIRIX.Common;
using GALRIRIX.Common.DataMap;

namespace GALRIRIX.Filters.Interface
{

	#region IFilterSpecificatorList interface

	public interface IFilterSpecificatorList
	{
		void AddSpecNode(string text, NodeTag tag);
	}

	#endregion IFilterSpecificatorList interface

	#region FilterItemSpec
	/// <summary>
	/// Описание филтр-итемов для таблицы.
	/// </summary>

	[Serializable()]
	public abstract class FilterItemSpec : ISerializable
	{
		#region Fields and properties

		/// <summary>
		/// Points to the next spec in the owning list; set by FilterItemsSpecs.Add and followed by
		/// FilterItemSpecEnumerator.
		/// </summary>
		internal FilterItemSpec _next;

		#endregion

		public abstract string Title {get;}
		#region Methods

		public abstract IFilterItem CreateField();
		
		public abstract IFieldValueEditor CreateEditor(object home);

		public abstract void GetMandatoryTables(Hashtable TableNames);

		#endregion

		#region Constructor

		/// <summary>
		/// The spec is added to specs before any derived constructor body runs, and specs must not
		/// be null.
		/// </summary>
		public FilterItemSpec(FilterItemsSpecs specs)
		{
			specs.Add(this);
		}

		#endregion


		#region Serialization

		
		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Writing _next pulls every spec after this one in the list into the same
			// serialization graph.
			info.AddValue("_next",_next);
		}
		protected FilterItemSpec(SerializationInfo info, StreamingContext context):base()
		{
			_next=(FilterItemSpec)info.GetValue("_next",typeof(FilterItemSpec));
		}

		#endregion
	}
	#endregion FilterItemSpec
	
	#region CustomFilterItem

	[Serializable()]
	public abstract class CustomFilterItem : IFilterItem, ICloneable, ISerializable
	{
		#region Fields, properties, constructor
		/// <summary>
		/// Items start out filled.
		/// </summary>
		private bool m_IsFilled=true;
		public abstract FilterItemSpec Specification { get; }
		public bool IsFilled	
		{
			get
			{
				return m_IsFilled;
			}
			set
			{
				m_IsFilled=value;
			}
		}

		public string IsFilledText
		{
			get
			{
				if (!m_IsFilled)
					return "нет";
				return "да";
			}
		}

		public CustomFilterItem()
		{
		}
		#endregion
		#region Methods

		public abstract void PrepareDescription(System.Text.StringBuilder text);

		public abstract void PrepareWhereCondition(int number,System.Text.StringBuilder text,GALRIRIX.Common.DataMap.ITableD table,int table_number);
		
		public abstract void PrepareParameters(int number,ArrayList parameters);

		public abstract void PrepareParameters(int number,Hashtable parameters);

		public abstract string Title  { get; set; }

		public abstract void GetMandatoryTables(Hashtable TableNames);

		public abstract string id { get; } 

		public abstract object Clone();
		#endregion

		#region Serialization
		
		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("m_IsFilled",m_IsFilled);
		}

		protected CustomFilterItem(SerializationInfo info, StreamingContext context):base()
		{
			m_IsFilled=info.GetBoolean("m_IsFilled");
            
		}

		#endregion
	}

	#endregion CustomFilterItem

}
