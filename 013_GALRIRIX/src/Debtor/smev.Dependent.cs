/*
 * Describes one dependent of a debtor for JSON exchange with Newtonsoft.Json. The constructor
 * fills in defaults, so a new instance already counts as a dependent child with empty identifiers
 * and empty nested documents. Properties absent from incoming JSON keep those defaults.
 */
using Newtonsoft.Json;
using Addresses;
using Addresses3;
using DebtorAddress;
using DebtorPassport;
using Statements;
using Address = Addresses3.Address;
using IdentityDocument = DebtorAddress.IdentityDocument;
using FoundationInfo = Statements.FoundationInfo;

namespace Debtor
{
    /// <summary>
    /// Информация о иждивенцe должника
    /// </summary>
    internal class Dependent
    {
        public Dependent()
        {
            IsDependent = true;
            Sex = false;
            // These are empty strings rather than null, so they serialize as "" instead of null.
            // The name fields are not set here and stay null.
            INN = string.Empty;
            SNILS = string.Empty;
            Passport = new PassportDetails();
            Address = new Address();
            // Uses DebtorRecord.RelationshipKind, not the RelationshipType used by
            // DebtorFamilyModel, so values do not carry over between the two models without
            // conversion.
            Relationship = DebtorRecord.RelationshipKind.Child;
            Certificate = new IdentityDocument();
            RequestFoundation = new FoundationInfo();
            NoPayReason = string.Empty;
            NotificationReachAge = NotifyAge.noNotify;
        }

        [JsonProperty("isDependent")]
        public bool IsDependent { get; set; }

        [JsonProperty("lastName")]
        public string LastName { get; set; }

        [JsonProperty("firstName")]
        public string FirstName { get; set; }

        [JsonProperty("middleName")]
        public string MiddleName { get; set; }

        [JsonProperty("sex")]
        public bool Sex { get; set; }

        [JsonProperty("inn")]
        public string INN { get; set; }

        [JsonProperty("snils")]
        public string SNILS { get; set; }

        /// <summary>
        /// Kept as plain text with no date converter, so whatever format the JSON carries passes
        /// through unchanged.
        /// </summary>
        [JsonProperty("birthDate")]
        public string BirthDate { get; set; }

        [JsonProperty("livingWageType")]
        public LivingWageKind LivingWageType { get; set; }

        [JsonProperty("passport")]
        public PassportDetails Passport { get; set; }
        
        [JsonProperty("address")]
        public Address Address { get; set; }

        [JsonProperty("relationship")]
        public DebtorRecord.RelationshipKind Relationship { get; set; }

        [JsonProperty("certificate")]
        public IdentityDocument Certificate { get; set; }

        [JsonProperty("requestFoundation")]
        public FoundationInfo RequestFoundation { get; set; }

        [JsonProperty("noPayReason")]
        public string NoPayReason { get; set; }

        [JsonProperty("notificationReachAge")]
        public NotifyAge NotificationReachAge { get; set; }
    }
}
