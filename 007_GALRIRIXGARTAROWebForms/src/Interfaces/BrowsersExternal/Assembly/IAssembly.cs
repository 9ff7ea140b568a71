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

        string GetListAgendaFromLastAssemblyJson(string et_ArbitrMenu);

        string EditContact(string json);

        string ContactAllLookup();

        string ContactOneLookup();

        string ContactCreditorLookup();

        string GetSRO();

        string GetPhysicFIOAndAddress();

        string GetRosreestr();

        void SaveRosreestr(string json);

        string GetCommCreditors(string et_ArbitrMenu);

        string GetCreditorsForMembers(string on_type);

        string GetGroupClaimsForMembers(string on_type);

        string GetGroupClaimsBuildersCreditorsForMembers(string on_type, string json);

        string GetCreditorsForNotification(string on_type);

        string GetWorkersForNotification(string on_type);

        string GetWorkersForMembers(string on_type);

        string GetRepresentativeListByMember(string json);

        void SetDocumentsGenerationType(bool documents_generation_type);

        bool GetDocumentsGenerationType();

        void GenerateNotify(string json);

        void GenerateNotifyPackage(string json, bool on_type);

        void PrintEnvelope(string json);

        void EfirSendAboutAssembly();

        void EfirSendAboutResults();

        void OpenRequestContractKommersant();

        void AddRepresentative(string json);

        void EditRepresentative(string json);

        string GetCountBuildersCreditors(string json, string on_type);

        string GetBuildersCreditorsMembers(string json, string on_type);

        string GetBuilderCreditorsForNotification(string json, string on_type);

        string GetProcedureId();

        string GetDebtorAddress();

        string GetJudgeInfo();

        string GetManagerWorkAddress();

        string GetDebtorName();

        string GetActionId(string json);

        string GetCustomAddress(string on_type, bool et_ArbitrMenu);

        void GenerateBulletinPackage(string json, bool et_ArbitrMenu);

        string GetProceduresAgenda();

        string GetProcedureAgendaFull();

        void GenerateVoteList();

        string GetDefaultReceptionTimeJson();

        void SetDefaultReceptionTime(string json, string key);

        string GetFIOCommCreditorVP(string json);

        string GetCountWorker();

        void OpenWorkerProps();

        string GetHolidaysByDate(int year, int month);

        void UpdateMemberInfo(string json);

        bool UpdateRepresentative(string json);

        string CreateNewRepresentative(string json);

        bool DeleteRepresentative(string json);

        void OnSaveAndGoToAgenda(bool save_only);
    }
}
