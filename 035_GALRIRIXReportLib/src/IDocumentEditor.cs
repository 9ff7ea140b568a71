namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// Interface for all document editors
	/// </summary>
	public interface IDocumentEditor
	{
		/// <summary>
		/// Save this document
		/// </summary>		
		void	Save();
        
		/// <summary>
		/// Show this document
		/// </summary>
		void	Show();

		/// <summary>
		/// Quit this document
		/// </summary>
		void	Quit();
	}
}
