namespace GALRIRIX.GARTARO.WebForms.Interfaces
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IManagerProcedurePropsAdditionalTabExternal<T>
    {
        string GetTabName();

        string GetContentForTab();

        string OpenCreditorRegistryHolderLookup();

        string LoadRosReestrFromDB();

        void DeleteProcedure();

        void RecreateActions();

        void TabReady();

        void OpenNumberingInstructions();

        void OpenFormFormationRegisterOfCreditorsClaims();

        string GetProbiliOptions();

        void PrepareDataForPreview();
    }
}
