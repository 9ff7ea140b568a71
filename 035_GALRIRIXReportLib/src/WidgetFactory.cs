/*
 * Maps element names to widget types in a single instance. It starts empty, so each widget type
 * must be registered before DocumentCardControl asks for it.
 */
using System;
using System.Collections;
using System.Windows.Forms;

namespace GALRIRIX.ReportLib {
	/// <summary>
	/// Summary description for WidgetFactory.
	/// </summary>
	public class WidgetFactory: IElementWidgetFactory {
	//================================================
		private Hashtable _nameToConstructor;
		private WidgetFactory() {
			_nameToConstructor = new Hashtable();
		}

	//------
		public void Register(string key, Type widgetType) {
			_nameToConstructor[key] = widgetType;
		}

		public IElementWidget Produce(string key) {
			// Creates a new widget on every call. For an unregistered key the Type is null, and
			// CreateInstance throws ArgumentNullException.
			return (IElementWidget)Activator.CreateInstance((Type)_nameToConstructor[key]);
		}

		public static readonly WidgetFactory TheInstance = new WidgetFactory();
	}
}
