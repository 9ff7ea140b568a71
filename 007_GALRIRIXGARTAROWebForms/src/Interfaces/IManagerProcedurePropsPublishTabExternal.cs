namespace GALRIRIX.GARTARO.WebForms.Interfaces
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IManagerProcedurePropsPublishTabExternal<T> : IManagerProcedureExternalTab
    {
        void ShowInfoMessage(string message);

        string OpenNewsPaperLookup();

        void TabReady();
    }
}
