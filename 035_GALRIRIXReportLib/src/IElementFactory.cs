using System;

namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// Interface for elements factory
	/// </summary>
	public interface IElementFactory
	{
		/// <summary>
		/// Registers an element associated with an element type
		/// </summary>
		/// <param name="key"></param>
		/// <param name="elementType"></param>
		void Register(string key, Type elementType);

		/// <summary>
		/// Produces an instance of an element associated with an element type
		/// </summary>
		/// <param name="key"></param>
		/// <returns></returns>
		IElement Produce(string key);
	}
}
