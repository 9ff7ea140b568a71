using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects
{
	/// <summary>
	/// Соержит методы обобщенной обработки свойств реализующих интерфейс ICustomFields
	/// </summary>
	public class CustomFieldsUtil
	{
		/// <summary>
		/// Replaces the target's fields with the source's entries; the target's previous fields are
		/// dropped.
		/// </summary>
		public static void CopyFromTo(ICustomFields from, ICustomFields to)
		{
			to.CustomFields.Clear();
			foreach(ICustomField cf in from.CustomFields)
			{
				to.CustomFields.Add(cf);
			}
		}
	}
}
