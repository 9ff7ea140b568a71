using System;

namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// Interface fo element widget factory
	/// </summary>
	public interface IElementWidgetFactory
	{
		/// <summary>
		/// Registers an element widget associated with an element type
		/// </summary>
		/// <param name="key"></param>
		/// <param name="widgetType"></param>
		void Register(string key, Type widgetType);

		/// <summary>
		/// Produces an instance of a element widget associated with an element type
		/// </summary>
		/// <param name="key"></param>
		/// <returns></returns>
		IElementWidget Produce(string key);
	}
}
