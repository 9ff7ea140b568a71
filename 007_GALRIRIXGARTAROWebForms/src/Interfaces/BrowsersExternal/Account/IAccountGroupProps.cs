namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Account
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IAccountGroupProps
    {
        void OkForm(string json);

        void CloseForm();

        string GetAccountInfoData();

        string CreateDebtorBankAccount();
    }
}
