/*
 * Wraps the applicant profile of the petition data; ArbitrTransformer puts this same Profile
 * object into ArbitrData.applicant.
 */
namespace GALRIRIX.GARTARO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization
{
    public class Main
    {
        public Profile profile;
    }

    /// <summary>
    /// Personal data of the applicant. Dates and identity numbers are strings, and the registration
    /// address uses the serialization Address.
    /// </summary>
    public class Profile
    {
        public string place_birth;
        public Address registration_address;
        public string last_name;
        public string first_name;
        public string middle_name;
        public string last_fio;
        public string date_birth;
        public string snils;
        public string inn;
        public string identification_type;
        public string identification_serial;
        public string identification_number;
        public string identification_issued;   
    }
}
