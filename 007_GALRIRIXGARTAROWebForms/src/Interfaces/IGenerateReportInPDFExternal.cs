namespace GALRIRIX.GARTARO.WebForms.Interfaces
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IGenerateReportInPDFExternal
    {
        string PrintReportInPDF(string content, bool addSign, string pdfPath, bool openFile, string procName = null);

        string PrintOldReportInPDF(string content, bool addSign, string pdfPath, bool openFile, string procName = null);
    }
}
