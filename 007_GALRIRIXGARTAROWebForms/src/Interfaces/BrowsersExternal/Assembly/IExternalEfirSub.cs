namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Assembly
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IExternalEfirSub
    {
        string CreateNewAssemblyOnDatamart(string json);

        string DeleteAssemblyOnDatamart(string json);
    }
}
