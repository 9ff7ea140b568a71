/*
 * Extends IHome with custom fields, lists of existing and added items, duplicate lookup, row
 * preview and field changes used during import.
 */
using System.Collections;
using GALRIRIX.BLL;

namespace GALRIRIX.Economic.Import
{
	public interface IHomeBase : IHome, ICustomFields, ICustomFieldsManipulation
	{
		IList EconomicItems { get; }
		IList AddedItems { get; }
		IEconomicItem FindDuplicate(IEconomicItem em);
		void PreviewRow(PreviewRowBase row);
		void ChangeFields(IEconomicItem item);
	}
}
