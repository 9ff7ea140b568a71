/*
 * Describes one identity or civil-status document in a shape that Newtonsoft.Json reads and writes
 * under the lower-camel-case names given in JsonProperty, and gives a Russian display name for
 * each certificate kind. The properties only hold values. GetCertificateName is static and reads
 * no instance state, so callers pass CertificateType in themselves.
 */
using System;
using System.Diagnostics;
using System.Reflection.Emit;
using Newtonsoft.Json;

namespace DebtorPassport
{
    class IdentityDocument
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string name;
        /// <summary>
        /// ФИО заявителя полностью
        /// </summary>
        [JsonProperty("name")]
        public string Name
        {
            get { return name; }
            set { name = value; }
        }

        /// <summary>
        /// Тип документа
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DebtorFinance.CertificateKind2 certificateType;
        [JsonProperty("certificateType")]
        public DebtorFinance.CertificateKind2 CertificateType
        {
            get { return certificateType; }
            set { certificateType = value; }
        }

        /// <summary>
        /// Дата документа
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DateTime? date;
        /// <summary>
        /// The date is read and written through Addresses.NullableDateConverter instead of the
        /// serializer's default DateTime handling; the other properties use the defaults.
        /// </summary>
        [JsonProperty("date"), JsonConverter(typeof(Addresses.NullableDateConverter))]
        public DateTime? Date
        {
            get { return date; }
            set { date = value; }
        }

        /// <summary>
        /// Серия документа
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string serial;
        [JsonProperty("serial")]
        public string Serial
        {
            get { return serial; }
            set { serial = value; }
        }

        /// <summary>
        /// Номер документа
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string number;
        /// <summary>
        /// Serial and Number are strings, so leading zeros are kept when serialized.
        /// </summary>
        [JsonProperty("number")]
        public string Number
        {
            get { return number; }
            set { number = value; }
        }

        /// <summary>
        /// Кем выдан документ
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string givenBy;
        [JsonProperty("givenBy")]
        public string GivenBy
        {
            get { return givenBy; }
            set { givenBy = value; }
        }

        /// <summary>
        /// Путь к скану документа (POST)
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string docFilePath;
        /// <summary>
        /// Stores only the path text; no file is opened or checked here.
        /// </summary>
        [JsonProperty("docFilePath")]
        public string DocFilePath
        {
            get { return docFilePath; }
            set { docFilePath = value; }
        }

        /// <summary>
        /// Получить имя документа
        /// </summary>
        internal static string GetCertificateName(DebtorFinance.CertificateKind2 kind, bool isMale = false)
        {
            // Maps each listed kind to its Russian certificate title. Only the adoption case reads
            // isMale: true gives "усыновлении" (a son) and false gives "удочерении" (a daughter),
            // so with the default false the daughter form is returned.
            switch (kind)
            {
                case DebtorFinance.CertificateKind2.BirthCertificate: return "Свидетельство о рождении";
                case DebtorFinance.CertificateKind2.AdoptionCertificate: return isMale ? "Свидетельство об усыновлении" : "Свидетельство об удочерении";
                case DebtorFinance.CertificateKind2.MarriageCertificate: return "Свидетельство о заключении брака";
                case DebtorFinance.CertificateKind2.DivorceCertificate: return "Свидетельство о расторжении брака";
                case DebtorFinance.CertificateKind2.DeathCertificate: return "Свидетельство о смерти";
                case DebtorFinance.CertificateKind2.LegacyCertificate: return "Свидетельство о праве на наследство";
            }

            // Any kind not listed, including values outside the enum's named members, ends here
            // with null, so callers must handle a null name.
            return null;
        }
    }
}
