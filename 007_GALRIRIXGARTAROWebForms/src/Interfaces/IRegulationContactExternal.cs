namespace GALRIRIX.GARTARO.WebForms.Interfaces
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface IRegulationContactExternal
    {
        string LoadContacts();

        string SearchContacts(string actions, bool gridSearch = false);

        string UpdateDebtorParameters(string jsonText);

        string GetRegulationContactsByDebtor();

        string GetRegulationContactsByDebtorByType(string contactType);

        string CreateRegulationContact(string contactType, string postIndex);

        string GetRegulationContactsByType(string contactType);

        string GetKO(string contactCode);

        string GetKOByType(string postIndex, string contactType);
    }
}
