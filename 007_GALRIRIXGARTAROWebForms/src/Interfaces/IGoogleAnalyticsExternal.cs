namespace GALRIRIX.GARTARO.WebForms.Interfaces
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IGoogleAnalyticsExternal
    {
        string GetSearchOptions();

        string GetToken();

        void SendAction(string category, string action, string label);
    }
}
