using System.Collections;

namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Enumerates the items of the approved preview rows, in row order; rejected and undecided rows
	/// are left out, so the count matches Step_ParseRowsBase.ParsedSubjects_Count.
	/// </summary>
	public class ParsedSubjectEnumerator : IEnumerable
	{
		private IList m_PreviewData;

		public ParsedSubjectEnumerator(IList preview_data)
		{
			m_PreviewData = preview_data;
		}

		public IEnumerator GetEnumerator()
		{
			foreach (PreviewRowBase row in m_PreviewData)
				if (row.status == PreviewRowBase.Status.isApproved)
					yield return row.Item;
		}
	}
}
