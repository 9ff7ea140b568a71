/*
 * Typed constant whose value is read and written as of a date.
 */
using System;

namespace GALRIRIX.Interop.Application1C.Interfaces
{
	public interface IConst 
	{
		void SetType(params object[] args);
	
		object GetValue(DateTime Data);
		void SetValue(DateTime Data, object Value);
	}
}
