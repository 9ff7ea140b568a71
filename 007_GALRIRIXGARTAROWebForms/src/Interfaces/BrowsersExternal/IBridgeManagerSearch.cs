/*
 * Code-exchange and contract members return strings or bools, and GetSupportEmail and GetInfoEmail
 * match those on IBridge.
 */
namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IBridgeManagerSearch
    {
        string VerifyConnection();

        void openPublicLink(string url);

        void saveManagerInfo(string json);

        string saveProxySettings(string json);

        void closeForm();

        string sendConfirmCode(string login, string loginType);

        /// <summary>
        /// The code sits between login and loginType here, unlike in verifyBlockingCode below.
        /// </summary>
        string verifyConfirmCode(string login, string code, string loginType);

        string sendConfirmCodeTrial(string phone);

        /// <summary>
        /// All four Contract members return bool, so the page learns only success or failure, not a
        /// message.
        /// </summary>
        bool ContractStart(string json);

        bool ContractReg(string code);

        bool ContractRegEmail(string email);

        bool ContractRegConfirm(string json);

        string getEdition();

        void openLink(string url);

        void OpenSupportLink(string articleIdText);

        string getAccountLogin();

        string sendBlockingCode(string login, string loginType);

        /// <summary>
        /// Argument order is login, loginType, code, which differs from verifyConfirmCode. Passing
        /// values by position in that member's order would swap them.
        /// </summary>
        string verifyBlockingCode(string login, string loginType, string code);

        void exitApp();

        bool transferWorkplace(string data);

        void log(string message);

        bool isNeedConfirmData();

        void openProxySettings();

        string GetSupportEmail();

        string GetInfoEmail();

        bool IsWindowsServer();
    }
}
