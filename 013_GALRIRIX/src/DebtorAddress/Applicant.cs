/*
 * Applicant name and passport under all-lowercase JSON keys such as "lastname". The strings start
 * empty and the passport object is created up front, so it can be formatted right away.
 */
using Newtonsoft.Json;

namespace DebtorAddress
{
    internal class Applicant
    {
        [JsonProperty("lastname")]
        public string LastName { get; set; } = string.Empty;

        [JsonProperty("firstname")]
        public string FirstName { get; set; } = string.Empty;

        [JsonProperty("middlename")]
        public string MiddleName { get; set; } = string.Empty;

        [JsonProperty("passport")]
        public global::Addresses.PassportDetails Passport { get; set; } = new global::Addresses.PassportDetails();
    }
}
