namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Assembly
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IPdfForm
    {
        string OpenFolderDialog(string startPath);

        bool ValidatePath(string filesPath);

        string OpenFolder(string initialDirectory);

        string AskAndCreateDirectory(string pathToFolder);
    }
}
