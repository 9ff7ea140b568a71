/*
 * Defines more JSON-bound records and a flat applicant record. FoundationInfo and Certificate map
 * their properties to JSON keys, and their nullable dates go through NullableDateConverter.
 * Certificate.GetCertificateTitle maps a CertificateKind to a fixed Russian document title.
 * Applicant keeps its name, address, passport and date fields as separate typed properties rather
 * than nested objects. Certificates, marriage contracts and previous data are held as raw JSON
 * text in string properties.
 */
using Addresses;
using Addresses2;
using Converters;
using Debtor;
using DebtorFinance;
using NullableDateConverter = Converters.NullableDateConverter;
using DebtorPassport;
using Newtonsoft.Json;
using System;

namespace Statements {

    internal class FoundationInfo
    {
        /// <summary>
        /// Both backing fields start as null, so a key missing from the JSON leaves the matching
        /// property null.
        /// </summary>
        private DateTime? _foundationDate;

        private DecisionTypeEnum? _foundationType = null;

        [JsonProperty("foundationType")]
        public DecisionTypeEnum? FoundationType { get => _foundationType; set => _foundationType = value; }

        /// <summary>
        /// The date text is turned into a DateTime? by the named converter, not by the default date
        /// handling.
        /// </summary>
        [JsonProperty("foundationDate")]
        [JsonConverter(typeof(NullableDateConverter))]
        public DateTime? FoundationDate { get => _foundationDate; set => _foundationDate = value; }
    }

}

namespace Converters {

    internal class Certificate
    {
        [JsonProperty("name")]
        public string Name { get; set; }

        [JsonProperty("certificateType")]
        public CertificateKind CertificateType { get; set; }

        [JsonProperty("date")]
        [JsonConverter(typeof(NullableDateConverter))]
        public DateTime? Date { get; set; }

        [JsonProperty("serial")]
        public string Serial { get; set; }

        [JsonProperty("number")]
        public string Number { get; set; }

        [JsonProperty("givenBy")]
        public string GivenBy { get; set; }

        [JsonProperty("docFilePath")]
        public string DocFilePath { get; set; }

        /// <summary>
        /// Needs no instance data. It returns a Russian title for the known kinds and null for any
        /// other value, so callers must handle null.
        /// </summary>
        internal static string GetCertificateTitle(CertificateKind certificateType, bool isStepson = false)
        {
            switch (certificateType)
            {
                case CertificateKind.BirthCertificate:
                    return "Свидетельство о рождении";
                case CertificateKind.AdoptionCertificate:
                    // The title for an adoption depends on the flag: true gives the first text and
                    // the default false gives the second.
                    return isStepson ? "Свидетельство об усыновлении" : "Свидетельство об удочерении";
                case CertificateKind.MarriageCertificate:
                    return "Свидетельство о заключении брака";
                case CertificateKind.DivorceCertificate:
                    return "Свидетельство о расторжении брака";
                case CertificateKind.DeathCertificate:
                    return "Свидетельство о смерти";
                case CertificateKind.LegacyCertificate:
                    return "Свидетельство о праве на наследство";
                default: return null;
            }
        }
    }

}

namespace Addresses3 {

    internal partial class Applicant
    {
        public Guid Id { get; set; }

        public Guid DebtorId { get; set; }

        public Guid? ContactId { get; set; }

        public string Lastname { get; set; }

        public string Firstname { get; set; }

        public string Middlename { get; set; }

        public bool Sex { get; set; }

        public string INN { get; set; }

        public string SNILS { get; set; }

        public string PostIndex { get; set; }

        public string Region { get; set; }

        public int? RegionId { get; set; }

        public string City { get; set; }

        public string AAddress { get; set; }

        public DateTime? BirthDate { get; set; }

        public string BirthPlace { get; set; }

        public string PassportSerial { get; set; }

        public string PassportNumber { get; set; }

        public string PassportGivenBy { get; set; }

        public string PassportGivenByCode { get; set; }

        public DateTime? PassportGivenDate { get; set; }

        /// <summary>
        /// These three properties hold JSON as plain strings and are not parsed here, so a caller
        /// must serialize or deserialize them itself.
        /// </summary>
        public string CertificatesJson { get; set; }

        public string MarriageContractsJson { get; set; }

        public string PreviousDataJson { get; set; }

        public RelationshipType Relationship { get; set; }

        public bool IsDependent { get; set; }

        public bool IsHeir { get; set; }

        /// <summary>
        /// Backing field for RequestFoundationType. It starts as null, which means no foundation
        /// type has been set.
        /// </summary>
        private FoundationKind? _requestFoundationType = null;

        public LivingWageKind LivingWageType { get; set; }

        public string NoPayReason { get; set; }

        public NotifyAge ReachAgeNotify { get; set; }

        public FoundationKind? RequestFoundationType
        {
            get => _requestFoundationType;
            set => _requestFoundationType = value;
        }

        /// <summary>
        /// Explicitly null until it is assigned, in the same way as RequestFoundationType.
        /// </summary>
        public DateTime? RequestFoundationDate { get; set; } = null;
    }

}
