namespace GALRIRIX.ReportLib
{
	public enum ElementKind
	{
		/// <summary>
		/// Marks how an element was created; USER is the other kind.
		/// </summary>
		AUTO,	
		USER,
		// Kinds the element classes of 004, 014 and 034 give; like USER, they are evaluated as visible elements.
		Unknown, Block, Child, DimensionLess, Dimensional, Entry, Enumerable, Parent, Physical, Property, Self, Table, Variable,
	}
}
