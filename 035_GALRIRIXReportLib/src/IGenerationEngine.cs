namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// Interface for generation engines
	/// </summary>
	public interface IGenerationEngine
	{
		/// <summary>
		/// Initialize the generation process
		/// </summary>
		/// <param name="doc"></param>
		/// <param name="controller"></param>
		void Initialize(IDocument doc, IGenerationController controller);

		/// <summary>
		/// Generate document
		/// </summary>		
		void Generate();
		/// <summary>
		/// Overloads add a destination file name and whether to show the result.
		/// </summary>
		void Generate(string dstFileName);
		void Generate(string dstFileName, bool showDocument);
		
	}
}
