namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Debtors
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IExternalDebtor
    {
        GALRIRIX.GARTARO.Data.DeptorDS.DeptorRow DebtorRow { get; }

        string LoadDebtor();

        void ajax(object actions);

        string GetDebtorSex();

        void IsOpenPropsForm(bool open);

        string OpenPhysicIncomeForm(string incomesJson);

        void OnSaveSpouse();

        void OnSaveDependent();

        void OnAddPreviousSpouseFIO();

        string OpenAddressForm(string addressJson);

        void UpdateBtnOk(bool enabled);

        bool ValidateAccount(string messageFormat);

        void SetSelectedAccount(int accountType);
    }
}
