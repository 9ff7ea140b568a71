namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Assembly
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IPdfForm
    {
        string OpenFolderDialog(string on_type);

        bool ValidatePath(string on_type);

        string OpenFolder(string on_type);

        string AskAndCreateDirectory(string on_type);
    }
}
