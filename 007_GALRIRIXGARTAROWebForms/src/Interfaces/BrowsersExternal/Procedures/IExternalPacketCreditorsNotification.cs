/*
 * OpenFolderDialog, ValidatePath, OpenFolder and AskAndCreateDirectory repeat the signatures of
 * IPdfForm, and LogDebug matches the one on IBridge.
 */
namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Procedures
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IExternalPacketCreditorsNotification
    {
        void AddToMailOut(string mailOutJson);

        void PrintRequest(string html, bool withImages);

        void OpenRequestWord(string html, bool withImages, string contactsJson);

        /// <summary>
        /// addressKind is optional, and a C# caller that omits it passes -1.
        /// </summary>
        void PrintEnvelopes(string recipientsJson, int addressKind = -1);

        /// <summary>
        /// Only the single-file export takes a contacts string, while SaveAsManyPDF gets its pairs
        /// string and no contacts.
        /// </summary>
        void SaveAsOnePDF(string html, string outputFolder, bool openAfter, bool withImages, string contactsJson);

        void SaveAsManyPDF(string pairsJson, string outputFolder, bool openAfter, bool withImages);

        void LogDebug(string message);

        /// <summary>
        /// Takes one string, unlike IBridge.LogError, which takes a second one.
        /// </summary>
        void LogError(string message);

        string GetViewContent();

        string GetLastMailOutNumber();

        string GetDataFromLookup();

        string GetOutcomesFolder();

        string SearchContacts(string searchText);

        string GetSearchOptions();

        string OpenFolderDialog(string initialPath);

        bool ValidatePath(string folderPath);

        string OpenFolder(string folderPath);

        string AskAndCreateDirectory(string folderPath);

        void OpenProcedureDocCopy();

        void CloseWithoutMessage();
    }
}
