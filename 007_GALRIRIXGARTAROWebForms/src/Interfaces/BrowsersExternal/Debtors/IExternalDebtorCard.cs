namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Debtors
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IExternalDebtorCard
    {
        string LoadContacts();

        string LoadMeasures();

        string GetDebtorCardExternal();

        void SaveDebtorCardExternal(string actions);

        void CloseDebtorCardExternal();

        void LogError(string message, string ex);

        bool GetAccessGranted();

        string GetSearchOptions();

        void OnCardStateChanged();
    }
}
