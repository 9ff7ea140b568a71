/*
 * Declares a creditor form's contract: string loaders, an ajax call taking an untyped object,
 * contact selection, tab switching and a new-claim check.
 */
namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal
{
    public interface IExternalCreditor
    {
        string LoadCreditor();

        void ajax(object options);

        string LoadContacts();

        string LoadContactBanks();

        void SetContactId(string contact_data);

        void SelectNextTab();

        bool IsNewClaim();
    }
}
