/*
 * Declares a tabular import source that gives column names, all rows or rows from a given index, a
 * row count, a name and a per-row import note.
 */
using System.Collections;
using GALRIRIX.Common;

namespace GALRIRIX.Economic.Import
{
	public interface ISource
	{
		IEnumerable GetColumnNames();
		IEnumerable GetRows();
		IEnumerable GetExactRows(int FromRow);
		string GetSourceName();
		int Count { get; }
		Russian_numeral ColumnTitle { get; }
        string PrepareImportNote(System.DateTime time, SettingsBase settings, int irow);
	}
}
