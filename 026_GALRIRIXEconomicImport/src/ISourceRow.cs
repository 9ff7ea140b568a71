/*
 * Declares a source row that returns a column's text by column index.
 */
namespace GALRIRIX.Economic.Import
{
	public interface ISourceRow
	{
		string GetColumnValue(int icolumn);
	}
}
