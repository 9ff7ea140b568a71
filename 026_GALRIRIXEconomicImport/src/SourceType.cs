/*
 * Lists the kinds of import source, numbered one after another from CSV at 1 to CSV_AO at 9.
 */
namespace GALRIRIX.Economic.Import
{
	public enum SourceType
	{
		CSV = 1,
		XML,
		XLS,
		r1C77,
		r1С80,
		r1C81,
		OpenOfficeScv,
		Other,
        CSV_AO
	}
}
