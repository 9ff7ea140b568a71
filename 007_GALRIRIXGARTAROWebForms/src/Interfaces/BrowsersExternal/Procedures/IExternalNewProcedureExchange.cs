/*
 * Several members repeat the support and Bankrotech calls of IExternalDataExchange with the same
 * signatures.
 */
namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Procedures
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IExternalNewProcedureExchange
    {
        bool GetSupportIsActive();

        bool GetIsTrial();

        string GetManagerAcceptStatus();

        string GetUserDataExchangeSettings();

        void ShowActivateSupportForm();

        string GetCaseNumber();

        void StartExchangeForNewProcedure(string settingsJson);

        void ChooseProcedure();

        void SkipExchange();

        void BackToProcedureSelect();

        /// <summary>
        /// Unlike OpenSite in IExternalDataExchange, this one returns nothing and names its
        /// argument siteName.
        /// </summary>
        void OpenSite(string siteName);

        /// <summary>
        /// Both Rsit openers return a string, while OpenSite above returns nothing.
        /// </summary>
        string OpenRsitSite();

        string OpenRsitProfile();

        string GetBankrotechAccountInfo();

        string BankroTechAccountRegister(string accountInfo);

        void SaveBankrotechAccountInfo(string accountInfo);

        void MailToSupport();
    }
}
