/*
 * Notes column with id 'n'; it relies on TextParser's own handling.
 */
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
	// Заметки
	public class NoteFormat : TextParser
	{
		public NoteFormat() : base( 'n', "Примечания", "Massa" )
		{ }
	}
}
