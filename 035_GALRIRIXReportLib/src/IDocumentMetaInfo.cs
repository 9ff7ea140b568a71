using System.Collections;

namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// Interface for documents metainformation
	/// </summary>
	public interface IDocumentMetaInfo 
	{
		/// <summary>
		/// Id of this document
		/// </summary>
		string Id
		{
			get;
		}

		/// <summary>
		/// Name of this document
		/// </summary>
		string Name
		{
			get;
		}

		/// <summary>
		/// Engine for this document
		/// </summary>
		string Engine
		{
			// A string key, the kind IEngineFactory.Produce takes to build an IGenerationEngine.
			get;
		}

		/// <summary>
		/// Blank for this document
		/// </summary>
		string Blank
		{
			get;
		}

		/// <summary>
		/// Form for this document
		/// </summary>
		string Form
		{
			get;
		}

		/// <summary>
		/// List of elements id
		/// </summary>
		ArrayList ElementIdList
		{
			// Untyped ArrayList; items must be cast by the reader.
			get;
		}
	}
}
