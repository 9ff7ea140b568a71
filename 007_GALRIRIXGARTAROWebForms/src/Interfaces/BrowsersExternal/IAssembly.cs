/*
 * Declares the assembly page's contract, passing all data as plain strings and bools. Several
 * parameters carry JSON or lists. Most lookups return strings, while the members that create,
 * edit, delete, send or generate return nothing. No member takes or returns a typed model.
 */
namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal
{
    public interface IAssembly
    {

        void CreateNewAssembly(string json);

        void DeleteAssembly();

        string GetAssembliesByManProc();

        string GetAssemblyJsonByIdAndSetAssemblyCacheInGARTARO(string assemblyId);

        string ContactAllLookup();

        string ContactOneLookup();

        string GetListAgendaFromLastAssemblyJson(string currentDateAssembly);

        string EditContact(string memberData);
        
        string GetSRO();

        string GetCreditorsForMembers(string assemblyDate);

        string GetCreditorsForNotification(string assemblyDate);

        string GetRepresentatives();

        /// <summary>
        /// SetDocumentsGenerationType and GetDocumentsGenerationType form a bool setter and getter
        /// pair. The interface alone cannot require that the getter returns the last value set.
        /// </summary>
        void SetDocumentsGenerationType(bool generatePackage);

        bool GetDocumentsGenerationType();

        void AddRepresentative(string reprData);

        void EditRepresentative(string reprData);

        string GetRepresentativeById(string id);

        string GetTemplatesByGroup();

        string GetProcedureId();

        string GetActionId(string documentId);

        string GetCustomAddress();

        void GenerateBulletinPackage(string memberList, bool isNew);

        string GetProceduresAgenda();

        string GetProcedureAgendaFull();

        void EfirSendAboutAssembly();

        void EfirSendAboutResults();

        void PrintEnvelope(string printEnveloperList);

        void GenerateNotify(string notifyList);

        void GenerateTemplateById(string templateId, string actionId);

        void GenerateVoteList();

        string GetManagerWorkAddress();

        string GetDebtorName();

        string GetDebtorAddress();

        string GetJudgeInfo();
    }
}
