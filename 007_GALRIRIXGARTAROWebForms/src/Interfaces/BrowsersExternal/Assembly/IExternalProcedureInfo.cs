namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Assembly
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page (the
    /// meeting view names it and implements none of its own).
    /// </summary>
    public interface IExternalProcedureInfo
    {
    }
}
