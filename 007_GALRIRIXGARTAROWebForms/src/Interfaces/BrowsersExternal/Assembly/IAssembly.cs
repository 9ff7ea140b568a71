/*
 * Gives, by signature alone, what a meeting page can call on its host form. Every parameter is a
 * string, bool or int, and every result is a string, bool or nothing, so structured data has to
 * cross as text. Several list getters take a date string as an argument.
 */
namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Assembly
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IAssembly
    {
        string CreateNewAssembly(string json);

        void DeleteAssembly();

        string GetAssembliesByManProc();

        string GetAssemblyListByManProcByType();

        string GetAssemblyJsonByIdAndSetAssemblyCacheInGARTARO(string json);

        string GetListAgendaFromLastAssemblyJson(string assemblyKind);

        string EditContact(string json);

        string ContactAllLookup();

        string ContactOneLookup();

        string ContactCreditorLookup();

        string GetSRO();

        string GetPhysicFIOAndAddress();

        string GetRosreestr();

        void SaveRosreestr(string json);

        string GetCommCreditors(string meetingJson);

        string GetCreditorsForMembers(string assemblyDate);

        string GetGroupClaimsForMembers(string assemblyDate);

        /// <summary>
        /// Unlike the neighbouring getters, the date string comes first here and a second string
        /// follows it.
        /// </summary>
        string GetGroupClaimsBuildersCreditorsForMembers(string assemblyDate, string json);

        string GetCreditorsForNotification(string assemblyDate);

        string GetWorkersForNotification(string assemblyDate);

        string GetWorkersForMembers(string assemblyDate);

        string GetRepresentativeListByMember(string json);

        /// <summary>
        /// This setter and GetDocumentsGenerationType below work over one bool, and the page reads
        /// back what it set only if the host stores it.
        /// </summary>
        void SetDocumentsGenerationType(bool documents_generation_type);

        bool GetDocumentsGenerationType();

        void GenerateNotify(string json);

        /// <summary>
        /// Returns nothing, like GenerateNotify, and adds a bool for the package case.
        /// </summary>
        void GenerateNotifyPackage(string json, bool someContactInPackage);

        void PrintEnvelope(string json);

        void EfirSendAboutAssembly();

        void EfirSendAboutResults();

        void OpenRequestContractKommersant();

        void AddRepresentative(string json);

        void EditRepresentative(string json);

        string GetCountBuildersCreditors(string json, string assemblyDate);

        string GetBuildersCreditorsMembers(string json, string assemblyDate);

        string GetBuilderCreditorsForNotification(string json, string assemblyDate);

        string GetProcedureId();

        string GetDebtorAddress();

        string GetJudgeInfo();

        string GetManagerWorkAddress();

        string GetDebtorName();

        string GetActionId(string json);

        /// <summary>
        /// Mixes types: the first flag arrives as a string while the second is a bool.
        /// </summary>
        string GetCustomAddress(string useWorkedDebtorAddress, bool useManagementDebtorAddress);

        void GenerateBulletinPackage(string json, bool openProcedureDocuments);

        string GetProceduresAgenda();

        string GetProcedureAgendaFull();

        void GenerateVoteList();

        string GetDefaultReceptionTimeJson();

        void SetDefaultReceptionTime(string json, string key);

        string GetFIOCommCreditorVP(string json);

        string GetCountWorker();

        void OpenWorkerProps();

        /// <summary>
        /// Same signature as in ISchedullerExternal, where month and year also travel as ints
        /// rather than as a date string.
        /// </summary>
        string GetHolidaysByDate(int year, int month);

        void UpdateMemberInfo(string json);

        /// <summary>
        /// Update and Delete report a bool and Create returns a string, while AddRepresentative and
        /// EditRepresentative above return nothing. Only these three give the page a result to
        /// check.
        /// </summary>
        bool UpdateRepresentative(string json);

        string CreateNewRepresentative(string json);

        bool DeleteRepresentative(string json);

        void OnSaveAndGoToAgenda(bool save_only);
    }
}
