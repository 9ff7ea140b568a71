/*
 * Describes a spouse for JSON exchange: names and earlier names, marriage record, certificate
 * fields, passport, birth data, tax and insurance identifiers, address, id and death data. Dates
 * and identifiers are kept as plain strings. Only PreviousFio and DeathDataEntry are created with
 * the instance. Marriage, Passport and Address stay null unless the JSON supplies them, so code
 * reading them must check for null.
 */
using System.Collections.Generic;
using Newtonsoft.Json;

namespace Dependents
{
    internal class Spouse
    {
        [JsonProperty("lastName")]
        public string LastName { get; set; }

        [JsonProperty("firstName")]
        public string FirstName { get; set; }

        [JsonProperty("middleName")]
        public string MiddleName { get; set; }

        /// <summary>
        /// Starts as an empty list, so a spouse with no earlier names can be iterated without a
        /// null check.
        /// </summary>
        [JsonProperty("previousFio")]
        public IList<global::Addresses2.PersonName> PreviousFio { get; set; } = new List<global::Addresses2.PersonName>();

        [JsonProperty("marriage")]
        public MarriageRecord Marriage { get; set; }

        [JsonProperty("certificate")]
        public string Certificate { get; set; }

        [JsonProperty("certificateNumber")]
        public string CertificateNumber { get; set; }

        [JsonProperty("certificateSerial")]
        public string CertificateSerial { get; set; }

        [JsonProperty("certificateIssued")]
        public string CertificateIssued { get; set; }

        [JsonProperty("passport")]
        public global::GALRIRIX.GARTARO.DBUpdate.DebtorFamily.To6300Models.SpousePassport6200 Passport { get; set; }

        [JsonProperty("birthDate")]
        public string BirthDate { get; set; }

        [JsonProperty("birthPlace")]
        public string BirthPlace { get; set; }

        [JsonProperty("inn")]
        public string INN { get; set; }

        [JsonProperty("snils")]
        public string SNILS { get; set; }

        [JsonProperty("address")]
        public global::DebtorAddress.Address Address { get; set; }

        [JsonProperty("id")]
        public string ID { get; set; }

        /// <summary>
        /// Created up front, so a spouse with no death information still carries an object here,
        /// holding that model's defaults.
        /// </summary>
        [JsonProperty("deathDataEntry")]
        public global::GALRIRIX.GARTARO.DBUpdate.DebtorFamily.To6300Models.SpouseDeathDataEntryModel6200 DeathDataEntry { get; set; }
            = new global::GALRIRIX.GARTARO.DBUpdate.DebtorFamily.To6300Models.SpouseDeathDataEntryModel6200();
    }
}
