/*
 * Defines the data shapes for a person record as it is read from or written to JSON with
 * Newtonsoft.Json. Each property is bound to its JSON key by JsonProperty. Person holds its
 * address, passport and certificate details as nested objects, and these are created empty up
 * front. The only logic is Address.FullAddress, which builds a single address line from the other
 * address parts each time it is read.
 */
using Dependents;
using Newtonsoft.Json;

namespace Converters {

    internal class Person
    {
        [JsonProperty("id")]
        public string Id { get; set; }
        [JsonProperty("lastName")]
        public string LastName { get; set; }
        [JsonProperty("firstName")]
        public string FirstName { get; set; }
        [JsonProperty("middleName")]
        public string MiddleName { get; set; }
        [JsonProperty("isMale")]
        public bool IsMale { get; set; } = true;
        [JsonProperty("birthDate")]
        public string BirthDate { get; set; }
        [JsonProperty("birthPlace")]
        public string BirthPlace { get; set; }

        /// <summary>
        /// These nested objects are created up front, so their members can be read without a null
        /// check when the JSON has no such key; an explicit null in the JSON still replaces them.
        /// </summary>
        [JsonProperty("address")]
        public Address Address { get; set; } = new Address();

        [JsonProperty("passport")]
        public Passport Passport { get; set; } = new Passport();
        [JsonProperty("certificate")]
        public CertificateDetails Certificate { get; set; } = new CertificateDetails();
        [JsonProperty("inn")]
        public string Inn { get; set; }
        [JsonProperty("snils")]
        public string Snils { get; set; }
    }

    internal class Passport
    {
        /// <summary>
        /// Passport fields start as empty strings, while CertificateDetails fields start as null,
        /// so absent values differ between the two.
        /// </summary>
        [JsonProperty("serial")] public string Serial { get; set; } = string.Empty;
        [JsonProperty("number")] public string Number { get; set; } = string.Empty;
        [JsonProperty("givenBy")] public string GivenBy { get; set; } = string.Empty;
        [JsonProperty("givenCode")] public string GivenCode { get; set; } = string.Empty;
        [JsonProperty("givenDate")] public string GivenDate { get; set; } = string.Empty;
    }

}

namespace Dependents {

    internal class Address
    {
        [JsonProperty("postIndex")]
        public string PostIndex { get; set; }
        [JsonProperty("region")]
        public string Region { get; set; }
        [JsonProperty("city")]
        public string City { get; set; }
        [JsonProperty("aaddress")]
        public string AAddress { get; set; }
        /// <summary>
        /// Nullable, so a missing or null regionCode stays null instead of becoming 0.
        /// </summary>
        [JsonProperty("regionCode")]
        public int? RegionCode { get; set; }
        /// <summary>
        /// Read-only and computed from the parts below; it is written out with the rest but has no
        /// setter to take an incoming value.
        /// </summary>
        [JsonProperty("fullAddress")]
        public string FullAddress
        {
            get
            {
                // Skips null or empty parts and keeps the fixed order index, region, city,
                // AAddress; for example PostIndex "123", Region "", City "X" and AAddress null
                // give "123, X", and all parts empty give "".
                var addressInfoElements = new System.Collections.Generic.List<string>();
                if (!string.IsNullOrEmpty(PostIndex))
                    addressInfoElements.Add(PostIndex);
                if (!string.IsNullOrEmpty(Region))
                    addressInfoElements.Add(Region);
                if (!string.IsNullOrEmpty(City))
                    addressInfoElements.Add(City);
                if (!string.IsNullOrEmpty(AAddress))
                    addressInfoElements.Add(AAddress);

                return string.Join(", ", addressInfoElements);
            }
        }

    }

    internal class CertificateDetails
    {
        [JsonProperty("series")] public string Series { get; set; }
        [JsonProperty("num")] public string Num { get; set; }
        [JsonProperty("givenDate")] public string GivenDate { get; set; }
    }

}
