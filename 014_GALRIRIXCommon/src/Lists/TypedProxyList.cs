using System;
using System.Collections;
using System.ComponentModel;

namespace GALRIRIX.Common.Lists
{
	/// <summary>
	/// Реализует интерфейс ITypedList, который сообщает распределенной сетке тип объектов, обрабатываемых
	/// этим списком и предоставляет выражения свойства интерфейса этого типа.
	/// </summary>
	public class TypedProxyList : ListProxy, System.ComponentModel.ITypedList
	{
		/// <summary>
		/// Defaults to object, which exposes no properties to a bound grid until a contained type
		/// is given.
		/// </summary>
		Type _containedType = typeof(Object);

		public TypedProxyList( IList l ) : base(l)
		{
		}

		public TypedProxyList( IList l, Type containedType ) : base(l)
		{
			_containedType = containedType;
		}

		public string GetListName(PropertyDescriptor[] listAccessors)
		{
			return string.Empty;
		}

		/// <summary>
		/// Columns come from the declared contained type, not from the items, so items of a derived
		/// type show only the base type's properties.
		/// </summary>
		public PropertyDescriptorCollection GetItemProperties(PropertyDescriptor[] listAccessors)
		{
			return TypeDescriptor.GetProperties( _containedType );
		}
	}
}
