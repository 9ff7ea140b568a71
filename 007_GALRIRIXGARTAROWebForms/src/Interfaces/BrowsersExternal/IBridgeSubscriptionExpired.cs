namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IBridgeSubscriptionExpired
    {
        void OpenDordador();

        string GetInfoEmail();
    }
}
