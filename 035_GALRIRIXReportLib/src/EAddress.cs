/*
 * Abstract address element; Element._Init creates its four attribute fields by reflection, each
 * starting with its ElementAttribute placeholder.
 */
using System;

namespace GALRIRIX.ReportLib{ 
	public abstract class EAddress : Element {
		
		/// <summary>
		/// C# runs these null initializers before the Element constructor, so they do not undo the
		/// attributes _Init assigns.
		/// </summary>
		[ElementAttribute("line", "________________________")]				protected Attribute line=null;
		[ElementAttribute("province", "________")]							protected Attribute province=null;
		[ElementAttribute("zip_code", "________")]							protected Attribute zipCode=null;
		[ElementAttribute("city", "г. ______")]								protected Attribute city=null;
	}
}
