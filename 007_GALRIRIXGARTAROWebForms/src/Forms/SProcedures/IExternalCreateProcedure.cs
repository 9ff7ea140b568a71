namespace GALRIRIX.GARTARO.WebForms.Forms.SProcedures
{
    /// <summary>
    /// Procedure setup bridge; lookups return strings to the page and the Show methods open
    /// application windows.
    /// </summary>
    public interface IExternalCreateProcedure
    {
        string GetViewName();
        
        string GetViewContent();

        /// <summary>
        /// Вернет форму создания нового процедуры
        /// </summary>
        string LoadProcedureCreateForm();

        /// <summary>
        /// Вернет типы процедур
        /// </summary>
        string GetProceduresType();

        /// <summary>
        /// Takes no argument, so the source PDF is chosen on the application side.
        /// </summary>
        string ParsePdf();

        /// <summary>
        /// Запускает выбор управляющего
        /// </summary>
        string SelectManager();

        /// <summary>
        /// Запускает выбор дебитора
        /// </summary>
        string SelectDebtor(string procedureType);

        /// <summary>
        /// Выбор судьи
        /// </summary>
        string SelectJudge();

        /// <summary>
        /// Выбор названия суда
        /// </summary>
        string SelectJudgeName();

        /// <summary>
        /// Создаёт процедуру и перезагружает форму
        /// </summary>
        string CreateProcedure(string jsonString);

        /// <summary>
        /// Проверяет на наличие уже создавшейся процедуры по его ID
        /// </summary>
        bool CheckProcedureForDebtor(string jsonString);

        /// <summary>
        /// Проверяет тип юр
        /// </summary>
        bool IsEnterprise();

        /// <summary>
        /// Standard procedure creation, separate from CreateProcedure, which takes JSON from the
        /// page.
        /// </summary>
        void StandartProcedureCreate();

        void ShowPDF();

        string GetCurrentManager();

        void LoadFinishForm();

        void ShowDebtorProperty(string debtorId);

        void ShowProcedureProperty(string procedureId);

        /// <summary>
        /// Проверяет тип процедуры для физиков
        /// </summary>
        bool IsProcedureForPhysical(string procedureID);

        /// <summary>
        /// Cost depends on the procedure type passed as a string from the page.
        /// </summary>
        string GetProcedureCost(string procedureType);

        void ShowPacketRequest();
        /// <summary>
        /// Lets the page decide whether to offer ShowPacketRequest for the given procedure.
        /// </summary>
        bool IsProcedureWithPacketRequest(string procedureID);
    }
}
