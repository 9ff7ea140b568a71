/*
 * Carries a single version string for the petition data.
 */
namespace GALRIRIX.GARTARO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization
{
    public class InfoJson
    {
        public string version;
    }
}
