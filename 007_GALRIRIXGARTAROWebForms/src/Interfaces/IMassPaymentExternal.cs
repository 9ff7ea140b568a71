namespace GALRIRIX.GARTARO.WebForms.Interfaces
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IMassPaymentExternal
    {
        string GetDebtorBalance();

        string GetClaims();

        void OpenInstruction();

        void OpenExcel(string json);

        void CalculateClaimRepayment();

        void SaveClaimPayments(string json);

        string GetProcedureTypeString();

        bool IsBuilder();
    }
}
