namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Assembly
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IExternalDocuments
    {
        void CommandNotImplemented(bool isWorkersAssembly, bool isBuildersAssembly);

        string GetFoldersForNotificationDocs();

        void GenerateNotifyAsWord(string json, bool package, string data_json);

        void SaveNotificationAsPDF(string json, bool package, string data_json);

        string GetTemplatesByGroup();

        void GenerateTemplateById(string id_template, string type);

        bool GetIsLocalDB();
    }
}
