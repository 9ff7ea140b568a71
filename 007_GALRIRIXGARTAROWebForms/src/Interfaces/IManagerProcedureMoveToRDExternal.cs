namespace GALRIRIX.GARTARO.WebForms.Interfaces
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IManagerProcedureMoveToRDExternal
    {
        void OkButton();

        void CloseButton();

        string GetContentForForm();

        void AlertManProcMoveAgreement();

        void OpenInstructionURL();
    }
}
