/*
 * Declares what a report preview page can ask of its form: view content and options, manager
 * details, mail-out numbers and recording, editing and printing of the report, opening related
 * property forms and sections, and folder dialogs and checks. The Open... methods that return a
 * string give the page a result. The section openers, such as OpenMailsSection, return nothing.
 */
namespace GALRIRIX.GARTARO.WebForms.Interfaces
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IManagerReportPreviewExternal
    {
        string GetViewContent();

        string GetReportPreviewOptions();

        string GetFoldersForReportDocs();

        string GetKO(string contactCode);

        string GetCurrentRegistryContent();

        string GetManagerAddress();

        string GetManagerSign();

        string GetMailOutNumber();

        string GetDefaultSelectedRecipients();

        /// <summary>
        /// mailNumber is optional and defaults to null. Callers that pass only recipientsJson leave
        /// the number to the implementing form.
        /// </summary>
        bool AddMailOut(string recipientsJson, string mailNumber = null);

        /// <summary>
        /// procName is optional and defaults to null here and in PrintReport, matching the PDF
        /// bridge's report methods.
        /// </summary>
        string EditReport(string content, bool addSign, string procName = null);

        string PrintReport(string content, bool addSign, string procName = null);

        string OpenManagerProps();

        string OpenManagerProcedurePropsMainTab();

        string OpenManagerProcedurePropsMainTabRestructuring();

        string OpenManagerProcedurePropsInventoryInfo();

        string OpenManagerProcedurePropsEstimateInfo();

        string OpenManagerProcedurePropsRegistryOwner();

        string OpenManagerProcedurePropsRegistrySummary();

        string OperCreditorRegistryDataAboutTK();

        string OpenManagerProcedurePropsManagerTeamTab();

        string OpenManagerProcedurePropsAppealsTab();

        string OpenManagerProcedurePropsMeasureTab();

        string OpenManagerProcedurePropsMemoTab();

        string OpenSubsidiaryForm();

        string OpenDebtorWorkersProps();

        string OpenDebtorBankCards();

        string OpenContactForm();

        string OpenContactProps(string contactId);

        string OpenDebtorProps();

        string OpenDebtorPropsAccountsTab();

        void OpenAccountingSummarySection();

        void OpenCreditorRegistrySection();

        void OpenBankruptEstateSection();

        void OpenBankruptEstatePersonalSection();

        void OpenCurrentClaimsSection();

        void OpenCreditorMeetingSection();

        void OpenDebtorDebtsSection();

        void OpenActionsSection();

        void OpenMailsSection();

        string OpenFolderDialog(string path);

        /// <summary>
        /// Unlike OpenFolder on the packet-request bridge, which returns nothing, this one returns
        /// a string.
        /// </summary>
        string OpenFolder(string path);

        bool AskAndCreateDirectory(string path);

        bool ValidatePath(string path);

        void OnClickSelectDocumentRecipient();

        void AlertInfo(string message);
    }
}
