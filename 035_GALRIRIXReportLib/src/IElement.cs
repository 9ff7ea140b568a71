using System.Collections;
using System.Xml;

namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// Interface for all report elements
	/// </summary>
	public interface IElement
	{
		/// <summary>
		/// Read-only name of this element
		/// </summary>
		string Name
		{
			get;
		}

		/// <summary>
		/// Value of this element
		/// </summary>
		string Value
		{
			get;
			set;
		}

		/// <summary>
		/// Read-only description of this element
		/// </summary>
		string Desc
		{
			get;
		}

		/// <summary>
		/// Settable, unlike Name and Desc, so the kind can change after the element is built.
		/// </summary>
		ElementKind Kind
		{
			get;
			set;
		}

		/// <summary>
		/// Has this element attributes?
		/// </summary>
		/// <returns></returns>
		bool HasAttributes();
		
		/// <summary>
		/// Create a new attribute
		/// </summary>
		/// <param name="param"></param>		
		void CreateAttribute(IAttribute param);


		/// <summary>
		/// Create a new attribute with its name and tag
		/// </summary>
		/// <param name="name"></param>
		/// <param name="tag"></param>
		/// <returns></returns>
		IAttribute CreateAttribute(string name, object tag);
		

		/// <summary>
		/// Gets a collection with the attributes of this element
		/// </summary>
		/// <returns></returns>
		ICollection GetAttributes();

		
		/// <summary>
		/// Has this element child elements?
		/// </summary>
		/// <returns></returns>
		bool HasChildElements();

		/// <summary>
		/// Returns child elements
		/// </summary>
		/// <returns></returns>
		ICollection GetChildElements();

		/// <summary>
		/// Appends a new child element
		/// </summary>
		/// <param name="elem"></param>
		void AppendChild(IElement elem);

		
		/// <summary>
		/// Evaluate this element and all its child elements in the specific context
		/// </summary>
		/// <param name="context"></param>
		void Eval(object context);

		
		/// <summary>
		/// Converts this element and is child elements into an xml element
		/// </summary>
		/// <param name="dom"></param>
		/// <returns></returns>
		XmlElement ConvertToXmlElement(XmlDocument dom);
	}
}
