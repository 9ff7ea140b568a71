namespace GALRIRIX.GARTARO.WebForms.Interfaces
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IManagerProcedureMoveExternal<T>
    {
        T MoveProcedureData { get; set; }

        string GetContentForForm();

        void OkButton();

        void CloseButton();
    }
}
