namespace GALRIRIX.GARTARO.WebForms
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IUserPermissionChecker
    {
        bool IsOperationAvailable(string operation);
    }
}
