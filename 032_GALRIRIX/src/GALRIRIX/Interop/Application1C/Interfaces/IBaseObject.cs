using System;

namespace GALRIRIX.Interop.Application1C.Interfaces
{
	/// <summary>
	/// Summary description for IBaseObject.
	/// </summary>
	public interface IBaseObject: IDisposable
	{
		/// <summary>
		/// Type describes the wrapped Value. Implementers are IDisposable, so holders must dispose
		/// them.
		/// </summary>
		Type Type{get;}
		object Value{get;}
	}
}
