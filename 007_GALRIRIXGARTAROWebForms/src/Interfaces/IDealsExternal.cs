namespace GALRIRIX.GARTARO.WebForms.Interfaces
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IDealsExternal
    {
        void Trace(string message);

        void GenerateReportContent(string json, int preference);

        void SaveReportToDb(string json);

        string GetContent();

        void OnCreateNewDeal();

        void OnEditDeal();

        void OnDeleteDeal();

        void OnDeleteDeals(int count);

        void OnSettlementsForDeal();

        void OpenFictiousBankruptcyDoc(int documentCode);

        bool IsRDRI();

        string GetSearchOptions();
    }
}
