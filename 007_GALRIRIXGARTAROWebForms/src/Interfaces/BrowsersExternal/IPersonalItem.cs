/*
 * Declares creating and deleting personal items from JSON strings, and fetching one item's JSON by
 * its id.
 */
namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal
{
    public interface IPersonalItem
    {
        void DeletePersonalItem(string json);
        string GetPersonalItemJsonByIdAndSetPersonalItemCacheInGARTARO(string personalItemId);
        void CreateNewPersonalItem(string json);
    }
}
