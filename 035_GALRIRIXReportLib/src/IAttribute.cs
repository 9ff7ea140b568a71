using System.Xml;

namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// Interface for all document attributes
	/// </summary>
	public interface IAttribute
	{
		/// <summary>
		/// Read-only name of this attribute
		/// </summary>
		string Name
		{
			get;
		}

		/// <summary>
		/// Value of this attribute
		/// </summary>
		object Value
		{
			// Typed as object, so callers must cast to the type the implementation stores.
			get;
			set;
		}

		/// <summary>
		/// Free pertinent pointer
		/// </summary>
		object Tag
		{
			// Free slot for caller data; CreateAttribute(name, tag) on IElement supplies its
			// initial value.
			get;
			set;
		}


		/// <summary>
		/// Evaluate this attribute in the specified context
		/// </summary>
		/// <param name="val"></param>		
		void Eval(string val);

		/// <summary>
		/// Convert this into xml element
		/// </summary>
		/// <param name="dom"></param>
		/// <returns></returns>
		XmlElement ConvertToXmlElement(XmlDocument dom);
	}
}
