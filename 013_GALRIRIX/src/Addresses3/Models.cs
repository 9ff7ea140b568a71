/*
 * Defines the JSON shapes for an heir record, its certificate and its passport, with
 * Newtonsoft.Json attributes fixing each key name. Nested objects are created up front. As a
 * result, when a JSON object lacks the address, passport or certificate key, the record still
 * holds a ready instance rather than null.
 */
using Addresses;
using Newtonsoft.Json;

namespace Addresses3
{
    class HeirRecord
    {
        [JsonProperty("id")]
        public string Id { get; set; }

        [JsonProperty("lastName")]
        public string LastName { get; set; }

        [JsonProperty("firstName")]
        public string FirstName { get; set; }

        [JsonProperty("middleName")]
        public string MiddleName { get; set; }

        /// <summary>
        /// Defaults to true, so a JSON object without "isMale" deserializes as male.
        /// </summary>
        [JsonProperty("isMale")]
        public bool IsMale { get; set; } = true;

        [JsonProperty("birthDate")]
        public string BirthDate { get; set; }

        [JsonProperty("birthPlace")]
        public string BirthPlace { get; set; }

        /// <summary>
        /// PostalAddress comes from the imported Addresses namespace, and its fullAddress value is
        /// computed from the other parts, not stored.
        /// </summary>
        [JsonProperty("address")]
        public PostalAddress Address { get; set; } = new PostalAddress();

        [JsonProperty("passport")]
        public Converters.PassportDetails Passport { get; set; } = new Converters.PassportDetails();

        [JsonProperty("certificate")]
        public CertificateRecord Certificate { get; set; } = new CertificateRecord();

        [JsonProperty("inn")]
        public string Inn { get; set; }

        [JsonProperty("snils")]
        public string Snils { get; set; }
    }

    class CertificateRecord
    {
        [JsonProperty("series")]
        public string Series { get; set; }

        [JsonProperty("num")]
        public string Num { get; set; }

        [JsonProperty("givenDate")]
        public string GivenDate { get; set; }
    }
}

namespace Converters
{
    /// <summary>
    /// Every field starts as an empty string rather than null, so a passport missing some keys
    /// reads "" for them.
    /// </summary>
    class PassportDetails
    {
        [JsonProperty("serial")]
        public string Serial { get; set; } = string.Empty;

        [JsonProperty("number")]
        public string Number { get; set; } = string.Empty;

        [JsonProperty("givenBy")]
        public string GivenBy { get; set; } = string.Empty;

        [JsonProperty("givenCode")]
        public string GivenCode { get; set; } = string.Empty;

        [JsonProperty("givenDate")]
        public string GivenDate { get; set; } = string.Empty;
    }
}
