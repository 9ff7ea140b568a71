/*
 * Mostly text in and text out: lookups take a query string and return a string, while the two Is
 * members take no arguments and answer a bool.
 */
namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Creditor
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IExternalCreditor
    {
        string LoadCreditor();

        /// <summary>
        /// The only member here that takes an object rather than a string.
        /// </summary>
        void ajax(object callback);

        string FindBank(string query);

        /// <summary>
        /// Narrows the query by a second string, the bank.
        /// </summary>
        string FindBranch(string query, string bank);

        string FindContact(string query);

        string FindPerson(string query);

        string SetContactId(string contactData);

        bool IsNewClaim();

        bool IsReadOnly();

        void SelectNextTab();

        string SearchPersonProbili(string query);

        string GetProbiliEgripOptions();

        string GetProbiliCounterpartyOptions();

        string GetRbnkBankOptions();

        string GetRbnkBranchOptions();

        string OpenFactAddressForm(string json);

        string OpenPostAddressForm(string json);

        string ParseProbiliAddress(string json);
    }
}
