namespace GARTARO.Web.Documents.Browser.Interfaces
{
    /// <summary>
    /// The page's script calls this contract through the scripting object; renaming or re-signing a
    /// member breaks those calls without any compile error.
    /// </summary>
    public interface IWebDocumentsExternal
    {
        /// <summary>
        /// Определяем, что сценарий работает в GARTARO
        /// </summary>
        /// <returns></returns>
        bool IsGARTARO();

        /// <summary>
        /// Получить данные
        /// </summary>
        string GetContent();

        /// <summary>
        /// ID документа
        /// </summary>
        string GetDocumentID();

        /// <summary>
        /// Получить пользовательские данные для назначения
        /// </summary>
        string GetCustomContent(string contentSource,
                                string args);

        /// <summary>
        /// Вызвать выбор контрагента в LooKup
        /// </summary>
        string SelectWithLookup();

        /// <summary>
        /// Открыть содержимое в Microsoft Word
        /// </summary>
        void OpenWithMSWord(string content);

        /// <summary>
        /// Напечатать документ
        /// </summary>
        void PrintDocuments(string content);
        
        /// <summary>
        /// Получить ответ сервера
        /// </summary>
        string GetResponse(string url, 
                           string requestData);

        /// <summary>
        /// Закрыть окно
        /// </summary>
        void CloseDialog();

        /// <summary>
        /// GUID процедуры из документа
        /// </summary>
        string GetProcedureID();


    }
}
