namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Procedures
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IExternalSelectNewProcedure
    {
        void CancelCloseForm();

        string GetFormSettings();

        void SaveProcedureLoadSettings(string value);

        string LoadFromDatamartToStoreAsync();

        void CancelDatamartLoad();

        string LoadFromBankrotechToStoreAsync();

        void CancelBankrotechLoad();

        string LoadFromEfirToStoreAsync();

        void CancelEfirLoad();

        string GetProceduresAsync(string filter);

        string SelectAsyncNewProcedure(string param);
    }
}
