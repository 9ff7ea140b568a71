namespace GALRIRIX.ReportLib
{
	public enum ElementKind
	{
		/// <summary>
		/// Marks how an element was created; USER is the other kind.
		/// </summary>
		AUTO,	
		USER,
	}
}
