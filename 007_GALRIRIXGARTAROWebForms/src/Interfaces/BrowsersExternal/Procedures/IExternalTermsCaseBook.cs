namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Procedures
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IExternalTermsCaseBook
    {
        string OpenSite(string url);

        void CloseForm();
    }
}
