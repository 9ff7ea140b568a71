/*
 * OpenRequestWord and PrintRequest share the same shape, content then workers, while
 * OpenRequestWordArgs puts its json before the content.
 */
namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.WorkersPacketRequest
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IWorkersPacketRequestExternal
    {
        string GetViewContent();

        void OpenRequestWordArgs(string actionsJson, string content);

        void OpenRequestWord(string content, string workers);

        void OnSelectT8TemplateType(int templateType);

        void PrintRequest(string content, string workers);

        string GetLastMailOutNumber();

        /// <summary>
        /// Takes one string only, unlike the packet notification version, which also has an
        /// optional int.
        /// </summary>
        void PrintEnvelopes(string envelopesJson);

        string GetFirstWorkDateForPeriod(string dateJson);

        /// <summary>
        /// Shares AddToMailOut and GetLastMailOutNumber with IExternalPacketCreditorsNotification.
        /// </summary>
        void AddToMailOut(string lettersJson);

        void SetWorkersOrderDate(string workerIdsJson, string orderDate);
    }
}
