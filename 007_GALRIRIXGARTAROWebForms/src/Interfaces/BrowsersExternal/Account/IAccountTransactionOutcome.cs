namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Account
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IAccountTransactionOutcome
    {
        string GetOutcomeType();

        string GetBankAccounts();

        string GetAccounts();

        string GetOutcomePurpose();

        bool CreateOutcome(string ok);

        string LoadContacts();

        bool NewOutcome();

        string GetOutcomeModel();

        bool NewBankAccount();
    }
}
