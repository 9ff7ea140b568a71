using System.Collections;
using System.Xml;

namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// Interface for documents
	/// </summary>
	public interface IDocument : IDocumentMetaInfo
	{
		/// <summary>
		/// Context of this document
		/// </summary>
		object Context
		{
			// Read-only here; IDocumentFactory.Produce(key, context) is the overload that supplies
			// it.
			get;
		}

		/// <summary>
		/// Add a new element into the document
		/// </summary>
		/// <param name="elem"></param>
		void AddElement(IElement elem);


		/// <summary>
		/// Returns a collection with the elements
		/// </summary>
		/// <returns></returns>
		ICollection GetElements();


		/// <summary>
		/// Returns true if this document is interactive
		/// </summary>
		/// <returns></returns>
		bool IsInteractive();


		/// <summary>
		/// Converts this into xml DOM
		/// </summary>
		/// <returns></returns>
		XmlDocument ConvertToXmlDom();

		/// <summary>
		/// Writes the document skeleton in a file
		/// </summary>
		/// <param name="fname"></param>
		void WriteSkeleton(string fname);
	}
}
