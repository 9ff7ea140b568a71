/*
 * Holds one family member of a debtor as a JSON shape for Newtonsoft.Json. It carries names, tax
 * and insurance numbers, address parts, identity documents, the relationship to the debtor and
 * benefit flags. Each property is bound to an explicit JSON key, and nested documents use types
 * from other namespaces brought in through aliases.
 */
using System;
using System.Collections.Generic;
using Addresses;
using Addresses3;
using Converters;
using DebtorAddress;
using DebtorPassport;
using Newtonsoft.Json;
using DebtorFinance;
using Applicant = DebtorAddress.Applicant;
using Certificate = Converters.Certificate;
using Foundation = DebtorPassport.Foundation;
using PassportDetails = Addresses.PassportDetails;
using RelationshipType = Addresses2.RelationshipType;

namespace Debtor
{
    /// <summary>
    /// Информация о должнике
    /// </summary>
    internal class DebtorFamilyModel
    {
        /// <summary>
        /// Collections and nested objects start non-null. Code reading a model built here, or
        /// deserialized from JSON that omits these keys, can use them without null checks.
        /// </summary>
        public DebtorFamilyModel()
        {
            Passport = new PassportDetails();
            Certificates = new Dictionary<CertificateKind, Certificate>();
            MarriageContracts = new List<DocumentInfo>();
            PreviousData = new List<Applicant>();
            RequestFoundation = new Foundation();
        }

        [JsonProperty("id")]
        public Guid Id { get; set; }

        [JsonProperty("debtorId")]
        public Guid DebtorId { get; set; }

        /// <summary>
        /// Unlike Id and DebtorId, this is nullable, so it may be absent and is then serialized as
        /// null.
        /// </summary>
        [JsonProperty("contactId")]
        public Guid? ContactId { get; set; }

        [JsonProperty("lastname")]
        public string Lastname { get; set; }

        [JsonProperty("firstname")]
        public string Firstname { get; set; }

        [JsonProperty("middlename")]
        public string Middlename { get; set; }

        [JsonProperty("sex")]
        public bool Sex { get; set; }

        [JsonProperty("inn")]
        public string INN { get; set; }

        [JsonProperty("snils")]
        public string SNILS { get; set; }

        [JsonProperty("postIndex")]
        public string PostIndex { get; set; }

        [JsonProperty("region")]
        public string Region { get; set; }

        [JsonProperty("regionId")]
        public int? RegionId { get; set; }

        [JsonProperty("city")]
        public string City { get; set; }
		
        /// <summary>
        /// The JSON key is "aaddress" with a doubled letter and is matched exactly as written, so
        /// changing it on only one side breaks binding.
        /// </summary>
        [JsonProperty("aaddress")]
        public string AAddress { get; set; }

        [JsonProperty("passport")]
        public PassportDetails Passport { get; set; }
        
        /// <summary>
        /// Keyed by CertificateKind, so each kind holds at most one certificate. A second
        /// certificate of the same kind replaces the first.
        /// </summary>
        [JsonProperty("certificates")]
        public Dictionary<CertificateKind, Certificate> Certificates { get; set; }

        [JsonProperty("marriageContracts")]
        public IList<DocumentInfo> MarriageContracts { get; set; }

        [JsonProperty("previousData")]
        public IList<Applicant> PreviousData { get; set; }
        
        [JsonProperty("relationship")]
        public RelationshipType Relationship { get; set; }

        [JsonProperty("isDependent")]
        public bool IsDependent { get; set; }

        [JsonProperty("isHeir")]
        public bool IsHeir { get; set; }

        [JsonProperty("livingWageType")]
        public LivingWageKind LivingWageType { get; set; }

        [JsonProperty("noPayReason")]
        public string NoPayReason { get; set; }

        [JsonProperty("reachAgeNotify")]
        public NotifyAge ReachAgeNotify { get; set; }

        [JsonProperty("requestFoundation")]
        public Foundation RequestFoundation { get; set; }
    }
}
