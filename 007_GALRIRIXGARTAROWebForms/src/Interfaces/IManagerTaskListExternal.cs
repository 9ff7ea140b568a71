namespace GALRIRIX.GARTARO.WebForms.Interfaces
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IManagerTaskListExternal
    {
        void LogError(string message);

        void LogDebug(string message);

        string GetManagerTasks();

        string GetProceduresList();

        void CloseTaskPropsPanel();

        bool OpenTaskProps(string actions, string procedureId, bool generateMessage);

        void CloseTaskListPanel();

        void ShowFullTaskListPanel();

        void OpenFedresursMessageLink(string messageId);
    }
}
