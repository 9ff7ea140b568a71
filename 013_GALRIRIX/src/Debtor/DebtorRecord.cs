/*
 * JSON model of a debtor's dependent, whose nested passport, address, certificate and
 * request-foundation objects are created with the instance, so a new record has none of them null.
 * Two enum settings are stored in private fields and exposed to JSON as strings. Their setters
 * parse the text case-insensitively and fall back to a default when it does not match, while typed
 * getters give the enum value to code. IsNotPaid is derived from the living-wage setting.
 */
using System;
using Newtonsoft.Json;

namespace Debtor
{
    internal class DebtorRecord
    {
        /// <summary>
        /// These fields back the string properties below, so their values are what a record gets
        /// when the JSON omits those keys.
        /// </summary>
        private LivingWageLevel _livingWageType = LivingWageLevel.полный;
        private ReachAgeCategory _notificationReachAge = ReachAgeCategory.noNotify;

        [JsonProperty("isDependent")]
        public bool IsDependent { get; set; } = true;

        [JsonProperty("lastName")]
        public string LastName { get; set; }

        [JsonProperty("firstName")]
        public string FirstName { get; set; }

        [JsonProperty("middleName")]
        public string MiddleName { get; set; }

        [JsonProperty("sex")]
        public bool Sex { get; set; } = false;

        [JsonProperty("inn")]
        public string INN { get; set; } = string.Empty;

        [JsonProperty("snils")]
        public string SNILS { get; set; } = string.Empty;

        [JsonProperty("birthDate")]
        public string BirthDate { get; set; }

        [JsonProperty("livingWageType")]
        public string LivingWageType
        {
            get { return _livingWageType.ToString(); }
            // Text such as "ПОЛОВИНА" parses to половина, while unrecognized text or null leaves
            // полный.
            set { _livingWageType = ParseEnum(value, LivingWageLevel.полный); }
        }

        [JsonProperty("passport")]
        public global::DebtorPassport.Passport Passport { get; set; } = new global::DebtorPassport.Passport();

        [JsonProperty("address")]
        public global::Addresses3.Address Address { get; set; } = new global::Addresses3.Address();

        [JsonProperty("relationship")]
        public RelationshipKind Relationship { get; set; } = RelationshipKind.Child;

        [JsonProperty("certificate")]
        public global::DebtorAddress.IdentityDocument Certificate { get; set; } = new global::DebtorAddress.IdentityDocument();

        [JsonProperty("requestFoundation")]
        public global::Statements.FoundationInfo RequestFoundation { get; set; } = new global::Statements.FoundationInfo();

        /// <summary>
        /// This is a method rather than a property, so only the string form of the setting is
        /// written to JSON.
        /// </summary>
        public LivingWageLevel GetLivingWageType()
        {
            return _livingWageType;
        }

        [JsonProperty("noPayReason")]
        public string NoPayReason { get; set; } = string.Empty;

        [JsonProperty("notificationReachAge")]
        public string NotificationReachAge
        {
            get { return _notificationReachAge.ToString(); }
            // Unmatched text resets the value to noNotify instead of keeping the previous one.
            set { _notificationReachAge = ParseEnum(value, ReachAgeCategory.noNotify); }
        }

        public ReachAgeCategory GetNotificationAge()
        {
            return _notificationReachAge;
        }

        /// <summary>
        /// Returns true only for не_выплачивается, so both полный and половина count as paid.
        /// </summary>
        public bool IsNotPaid()
        {
            return _livingWageType == LivingWageLevel.не_выплачивается;
        }

        /// <summary>
        /// Enum.TryParse with ignoreCase set returns false for null, empty or unmatched text, and
        /// in that case the supplied fallback is returned.
        /// </summary>
        private T ParseEnum<T>(string value, T fallback) where T : struct
        {
            T parsed;
            return Enum.TryParse(value, true, out parsed) ? parsed : fallback;
        }

        public enum LivingWageLevel
        {
            полный = 0,
            половина = 1,
            не_выплачивается = 2,
        }

        public enum RelationshipKind
        {
            None = 0,
            Child = 1,
        }

        public enum ReachAgeCategory
        {
            noNotify = 0,
            age18 = 1,
            age23 = 2,
        }
    }
}
