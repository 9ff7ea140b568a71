/*
 * Declares the calls a packet-request page script can make on its form: reading the view's name
 * and content, printing, saving to PDF, Word output, adding to the mail-out list, folder checks
 * and lookups. Nearly every argument and result is a string, so structured data crosses the bridge
 * as text.
 */
namespace GALRIRIX.GARTARO.WebForms.Interfaces
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IExternalPacketRequest
    {
        void LogDebug(string message);

        string GetViewName();

        void OpenProcedureDocCopy();

        string GetViewContent();

        string LoadPacketRequestForm();

        string GetLastMailOutNumber();

        void PrintRequestArgs(string actions, string content);

        /// <summary>
        /// pathInTreeElements is optional. When the call goes through this interface, its
        /// empty-string default comes from this declaration, even if an implementing method
        /// declares a different default.
        /// </summary>
        void SaveAsPDF(string items, string savePath, string fileType, bool addHeader, bool singleFile, string pathInTreeElements = "");

        bool ValidatePath(string folderPath);

        bool AskAndCreateDirectory(string folderPath);

        void PrintRequest(string content);

        void OpenRequestWordArgs(string strargs);

        void OpenRequrestWord(string fFileName);

        void AddToMailOut(string argument);

        string GetDataFromLookup(string lookupType);

        /// <summary>
        /// returnUserAction is optional with a default of -1. As with SaveAsPDF, the default in
        /// this declaration applies to calls made through the interface.
        /// </summary>
        void PrintEnvelopes(string jsonText, int returnUserAction = -1);

        string Ajax(string url);

        void OpenTemplateInfoPage(string url);

        string UpdateManagerParametrs(string jsonText);

        string GetSroJson();

        string GetSroNameToPadezh(string sroName);

        string GetOutcomesFolder();

        string OpenFolderDialog(string actions);

        void OpenFolder(string folderPath);

        void OnAttachSign();

        void OnAddCopyOfMarriageCertificate();

        void OpenRegulationContactInstruction();

        void AlertInfo(string args);

        string EditPassport(string args);
    }
}
