/*
 * All results are strings, bools or nothing, and each parameter list is either empty or a single
 * string.
 */
namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.DataExchange
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IExternalDataExchange
    {
        string IsDataTransferWorking();

        string OpenSite(string url);

        void OpenSupportLink(string articleId);

        /// <summary>
        /// GetSupportIsActive, GetIsTrial, ShowActivateSupportForm and MailToSupport match members
        /// of IExternalNewProcedureExchange in name and signature, so one form class can serve
        /// both.
        /// </summary>
        bool GetSupportIsActive();

        bool GetIsTrial();

        void ShowActivateSupportForm();

        void MailToSupport();

        void CloseDataExchangeForm();

        string GetProceduresList();

        void SaveAllDataExchangeProcedures(string json);

        void SaveDataExchangeProcedure(string json);

        void SaveDataExchangeUserOptions(string json);

        string GetDataExchangeUserOptions();

        string GetDataExchangeLogs();

        void OpenFile(string filePath);

        bool CheckGoogleCalendarAttach();

        void AttachToGoogleCalendar();

        string GetManagerAcceptOffertsData();

        void SaveManagerAcceptOffertsData(string json);

        /// <summary>
        /// Same signatures as the three Bankrotech members of IExternalNewProcedureExchange:
        /// registering returns a string and saving returns nothing.
        /// </summary>
        string BankroTechAccountRegister(string json);

        string GetBankrotechAccountInfo();

        string GetManagerInfoForBankroTechRegister();

        void SaveBankrotechAccountInfo(string json);

        void StartTransferData();

        string GetSchedullerOptions();

        /// <summary>
        /// Shares this picker and validation pair with IPdfForm: a path string goes out and a bool
        /// check comes back.
        /// </summary>
        string OpenFolderDialog(string folderPath);

        bool ValidatePath(string folderPath);

        void OnSaveBackgroundSettings();

        void OnSaveSyncPhotoPath();

        void OnSendKmForBiddingChecked();

        bool HasProbiliSubscription();

        void OpenRsitWithLoginPopup();

        void OpenProbiliSubscribeInstruction();
    }
}
