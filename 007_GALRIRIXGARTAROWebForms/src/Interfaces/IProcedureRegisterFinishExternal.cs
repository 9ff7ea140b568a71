namespace GALRIRIX.GARTARO.WebForms.Interfaces
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IProcedureRegisterFinishExternal
    {
        void ShowDebtorPropertyForm();

        void ShowProcedurePropertyForm();

        void ShowPacketRequest();

        void ReadyCloseForm();

        void PrepareFedresursMessage();

        string GetViewName();

        string GetViewContent();

        bool IsProcedureWithPacketRequest();

        bool IsProcedureWithFedresursButton();
    }
}
