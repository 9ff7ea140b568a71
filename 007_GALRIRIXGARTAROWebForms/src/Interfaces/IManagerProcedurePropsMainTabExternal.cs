namespace GALRIRIX.GARTARO.WebForms.Interfaces
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IManagerProcedurePropsMainTabExternal<T>
    {
        string GetTabName();

        string GetContentForTab();

        string OpenDebtorProps();

        string OpenManagerProps();

        string OpenManagerList();

        void OpenKadArbitrCase(string url);

        string LoadCourtsFromDB();

        string LoadPhysicsFromDB();

        string LoadDeclarantsFromDB();

        void TabReady();

        string OpenProcedureContinueHistoryForm();

        void ShowWarningError(string message);
    }
}
