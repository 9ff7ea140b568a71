namespace GALRIRIX.GARTARO.WebForms.Interfaces
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IManagerProcedureTeamTabExternal<T> : IManagerProcedureExternalTab
    {
        void TabReady();

        string AddNewManProcTeam();

        string EditManProcTeam(string id);

        bool DeleteManProcTeam(string id);

        string CloneManProcTeam(string id);

        void OpenInstructions();
    }
}
