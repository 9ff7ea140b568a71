namespace GALRIRIX.GARTARO.WebForms.Interfaces
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IRegistryReportData
    {
        void OkButton(string content);

        void CloseButton();

        string GetContent();
    }
}
