/*
 * Maps a dependent person to JSON and defines PostalAddress, whose read-only fullAddress joins its
 * non-empty parts. The using aliases pin Foundation, IdentityDocument and PassportData to specific
 * namespaces, so each of those names resolves to one type in this file. Most nested members are
 * pre-created, so a dependent read from JSON that lacks those keys still has usable passport,
 * address, certificate and foundation objects.
 */
using System.Collections.Generic;
using Newtonsoft.Json;
using Addresses2;
using Addresses3;
using Converters;
using DebtorAddress;
using DebtorPassport;
using Foundation = Converters.Foundation;
using IdentityDocument = DebtorPassport.IdentityDocument;
using PassportData = DebtorAddress.PassportData;

namespace Dependents
{
    /// <summary>
    /// Иждевенец
    /// </summary>
    class Dependent
    {

        /// <summary>
        /// Defaults to true, so a dependent read without this key counts as a dependent.
        /// </summary>
        [JsonProperty("isDependent")]
        public bool IsDependent { get; set; } = true;

        [JsonProperty("lastName")]
        public string LastName { get; set; }

        [JsonProperty("firstName")]
        public string FirstName { get; set; }

        [JsonProperty("middleName")]
        public string MiddleName { get; set; }

        /// <summary>
        /// Defaults to false when "sex" is absent, whereas HeirRecord.IsMale defaults to true.
        /// </summary>
        [JsonProperty("sex")]
        public bool Sex { get; set; } = false;

        /// <summary>
        /// INN and SNILS start as "" rather than null when absent.
        /// </summary>
        [JsonProperty("inn")]
        public string INN { get; set; } = string.Empty;

        [JsonProperty("snils")]
        public string SNILS { get; set; } = string.Empty;

        [JsonProperty("birthDate")]
        public string BirthDate { get; set; }

        [JsonProperty("livingWageType")]
        public LivingWageLevel LivingWageType { get; set; }

        [JsonProperty("passport")]
        public PassportData Passport { get; set; } = new PassportData();

        [JsonProperty("address")]
        public Addresses2.Address Address { get; set; } = new Addresses2.Address();

        /// <summary>
        /// Child is used when "relationship" is missing from the JSON.
        /// </summary>
        [JsonProperty("relationship")]
        public SourceRelationship Relationship { get; set; } = SourceRelationship.Child;

        [JsonProperty("certificate")]
        public IdentityDocument Certificate { get; set; } = new IdentityDocument();

        [JsonProperty("requestFoundation")]
        public Foundation RequestFoundation { get; set; } = new Foundation();

        [JsonProperty("noPayReason")]
        public string NoPayReason { get; set; } = string.Empty;

        /// <summary>
        /// NoNotify is used when the key is absent.
        /// </summary>
        [JsonProperty("notificationReachAge")]
        public AgeNotifyMode NotificationReachAge { get; set; } = AgeNotifyMode.NoNotify;
    }
}

namespace Addresses
{
    class PostalAddress
    {
        [JsonProperty("postIndex")]
        public string PostIndex { get; set; }

        [JsonProperty("region")]
        public string Region { get; set; }

        [JsonProperty("city")]
        public string City { get; set; }

        [JsonProperty("aaddress")]
        public string AAddress { get; set; }

        [JsonProperty("regionCode")]
        public int? RegionCode { get; set; }

        /// <summary>
        /// Has no setter, so Newtonsoft writes "fullAddress" out but cannot set it on reading. The
        /// four text parts carry the data.
        /// </summary>
        [JsonProperty("fullAddress")]
        public string FullAddress
        {
            get
            {
                List<string> addresses = new List<string>();

                if (!string.IsNullOrEmpty(PostIndex))
                    addresses.Add(PostIndex);

                if (!string.IsNullOrEmpty(Region))
                    addresses.Add(Region);

                if (!string.IsNullOrEmpty(City))
                    addresses.Add(City);

                if (!string.IsNullOrEmpty(AAddress))
                    addresses.Add(AAddress);

                // Null or empty parts are skipped, so separators never double. For example,
                // PostIndex "123456", Region null, City "Town" and AAddress "Main 1" give "123456,
                // Town, Main 1". All parts empty give "". RegionCode never takes part.
                return string.Join(", ", addresses);
            }
        }
    }
}
