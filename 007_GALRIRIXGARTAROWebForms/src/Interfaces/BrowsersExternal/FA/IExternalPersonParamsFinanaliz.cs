namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.FA
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IExternalPersonParamsFinanaliz
    {
        string GetFAPersonParamsExternal();

        void SaveFAPersonParamsExternal(string json);

        string GetLivingWageAfterChangeWorkerCategory(string workerCategory);

        void CloseFAPersonParamsExternal();

        void OnCheckNotIncludedReport();
    }
}
