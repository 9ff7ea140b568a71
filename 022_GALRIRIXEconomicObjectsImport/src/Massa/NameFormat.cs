/*
 * Writes the cell text to the item's Name, under parser id 'x'.
 */
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
	// Наименование
	public class NameFormat : TextParser
	{
		public NameFormat() : base( 'x', "Наименование", "Massa" ) { }
		protected override void ApplyValue( string txt, IEconomicItem em )
		{
			( em as IMassa ).Name = txt;
		}
	}
}
