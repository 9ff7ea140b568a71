namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IBridge
    {
        void LogError(string message, string Ex);

        void LogDebug(string message);

        void AlertInfo(string message);

        void AlertWarning(string message);

        bool AlertYesNo(string message);

        void AlertError(string message, string Ex);

        string GetToken();

        string GetSupportEmail();

        string GetInfoEmail();

        string GetVersion();
    }
}
