/*
 * Wraps 1C enumeration objects through BaseObject, with CatalogCollection as a variant for the
 * catalogs collection that returns an int count and fetches items through another method name.
 */
using GALRIRIX.Interop.Application1C.Interfaces;

using System;

namespace GALRIRIX.Interop.Application1C.Objects
{
	/// <summary>
	/// Summary description for Enum.
	/// </summary>
	public class Enum : BaseObject, IEnum
	{
		#region Constructors
		public Enum(object parent) : base(parent) {}
		#endregion

		#region IEnum Members

		public object GetAttrib( string name )
		{
			return InvokeMethod("GetAttrib", name );
		}

		public double Count()
		{
			return (double)InvokeMethod("Count");
		}

		public virtual object ValueByIndex( int index )
		{
			return InvokeMethod("ValueByIndex", index);
		}

		public string Kind()
		{
			return (string)InvokeMethod("Kind");
		}

		public string KindPresent()
		{
			return (string)InvokeMethod("KindPresent");
		}

		public double Number()
		{
			return (double)InvokeMethod("Number");
		}

		public string Identifier()
		{
			return (string)InvokeMethod("Identifier");
		}

		public double Selected()
		{
			return (double)InvokeMethod("Selected");
		}

		#endregion
	}

	/// <summary>
	/// Summary description for CatalogCollection.
	/// </summary>
	public class CatalogCollection : Enum
	{
		#region Constructors
		public CatalogCollection(string localName, object parent) : base(parent) { _localName = localName;	}
		#endregion

		#region IEnum Members

		/// <summary>
		/// Hides Enum.Count rather than overriding it, so a call through an Enum or IEnum reference
		/// still returns the double version.
		/// </summary>
		public int Count()
		{
			return Convert.ToInt32(InvokeMethod("Count"));
		}
		
		public override object ValueByIndex( int index )
		{
			// Overrides the virtual lookup, so ValueByIndex called through an Enum reference also
			// uses the collection's own method name.
			return InvokeMethod("Получить", index);
		}


		#endregion
    }
}
