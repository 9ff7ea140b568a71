/*
 * Declares adding a custom field with a name and value to an economic item, returning an
 * ICustomField.
 */
using GALRIRIX.BLL;

namespace GALRIRIX.Economic.Import
{
	public interface ICustomFieldsManipulation
	{
		ICustomField AddCustomField(IEconomicItem em, string name, string value);
	}
}
