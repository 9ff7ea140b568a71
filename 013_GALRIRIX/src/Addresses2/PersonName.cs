/*
 * Carries a last, first and middle name under camelCase JSON keys, and each stays null until set.
 */
using Newtonsoft.Json;

namespace Addresses2
{
    internal class PersonName
    {
        [JsonProperty("lastName")]
        public string LastName { get; set; }

        [JsonProperty("firstName")]
        public string FirstName { get; set; }

        [JsonProperty("middleName")]
        public string MiddleName { get; set; }
    }
}
