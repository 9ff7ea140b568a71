namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// Interface for all documents cards
	/// </summary>
	public interface IDocumentCard
	{
		/// <summary>
		/// Attaches this card to a document so it can present or edit it.
		/// </summary>
		void Bind(IDocument doc);
	}
}
