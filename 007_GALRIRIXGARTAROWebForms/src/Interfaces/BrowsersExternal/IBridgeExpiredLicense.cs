namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IBridgeExpiredLicense
    {
        void ClickBuy();

        string GetInfoEmail();
    }
}
