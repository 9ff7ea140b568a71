using System;

namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// Interface for all documents factory classes
	/// </summary>
	public interface IDocumentFactory
	{
		/// <summary>
		/// Registers new document associated with a document type
		/// </summary>
		/// <param name="key"></param>
		/// <param name="documentType"></param>
		void Register(string key, Type documentType);


		/// <summary>
		/// Loads metainformation
		/// </summary>
		void LoadDocumentMetainfo();

		/// <summary>
		/// Add new metainfo
		/// </summary>
		/// <param name="meta"></param>
		void AddMetaInfo(DocumentMetaInfo meta);

		/// <summary>
		/// Get Meta Info
		/// </summary>
		/// <param name="documentId"></param>
		/// <returns></returns>
		DocumentMetaInfo GetMetaInfo(string documentId);


		/// <summary>
		/// Produces an instance of a document associated with
		/// a document type
		/// </summary>
		/// <param name="key"></param>
		/// <returns></returns>
		IDocument Produce(string key);

		/// <summary>
		/// Produces an instance of a document associated with
		/// a document type and with the specific context
		/// </summary>
		/// <param name="key"></param>
		/// <param name="context"></param>
		/// <returns></returns>
		IDocument Produce(string key, object context);
	}
}
