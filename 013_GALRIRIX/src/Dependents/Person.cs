/*
 * JSON model of a person's names and passport. The names start as empty strings and Passport
 * starts as a new PassportData, so a new instance always has a non-null Passport.
 */
namespace Dependents
{
    using Newtonsoft.Json;
    using DebtorAddress;

    internal class Person
    {
        [JsonProperty("lastname")]
        public string LastName { get; set; } = string.Empty;

        [JsonProperty("firstname")]
        public string FirstName { get; set; } = string.Empty;

        [JsonProperty("middlename")]
        public string MiddleName { get; set; } = string.Empty;

        [JsonProperty("passport")]
        public PassportData Passport { get; set; } = new PassportData();
    }
}
