namespace GALRIRIX.GARTARO.WebForms.Interfaces
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IManagerProcedurePropsAttachedFileTabExternal
    {
        string GetTabName();

        void TabReady();

        string GetContentForTab();

        void ViewSelectedFile(string fileName);

        string AddAttachedFile();

        bool RemoveAttachedFile(string fileName);

        void OpenAttachedFileFolder();

        void PrintAttachedFile(string fileName);

        void ClearPreview();
    }
}
