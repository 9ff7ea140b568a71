namespace GALRIRIX.GARTARO.WebForms.Interfaces
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IAnalyticsExternal
    {
        void OpenCustomUrl(string url);
    }
}
