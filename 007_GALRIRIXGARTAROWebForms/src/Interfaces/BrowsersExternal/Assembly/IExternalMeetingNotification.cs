namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Assembly
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IExternalMeetingNotification
    {
        string GetContentData();

        string GetLastMailOutNumber();

        void GenerateReport(string json1, string json2, string json3);

        void GenerateReportForIndividualDocuments(string json1, string json2, string json3);
    }
}
