/*
 * Members take a document id, path or body as a string, and all of them return a string except
 * OpenCourtDocPdfByPath.
 */
namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.CourtDocuments
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IExternalCourtDocuments
    {
        string GetCourtDocList();

        string GetCourtCreditorClaims();

        string GetCourtDocById(string docId);

        /// <summary>
        /// The only member that pairs the document string with a bool.
        /// </summary>
        string CreateCourtDoc(string docJson, bool fileChanged);

        string UpdateCourtDoc(string docJson);

        string DeleteCourtDoc(string docJson);

        string ShowCourtDocInFolder(string docId);

        void OpenCourtDocPdfByPath(string path);

        string OpenCourtDocPDF(string docId);

        string GetHtmlFileFromPDF(string docId);

        string SelectDocument();

        string CaseOpenSite();

        /// <summary>
        /// Takes a path and a bool, so the caller decides how the path is to be read.
        /// </summary>
        string CheckDocumentExist(string docPath, bool isFileStorage);
    }
}
