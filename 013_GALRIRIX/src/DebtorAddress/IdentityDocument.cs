/*
 * JSON model of an identity document: a certificate type plus series, number and issuer under
 * camelCase keys. The strings start as empty, so a new instance, or one read from JSON lacking
 * those keys, holds "" rather than null.
 */
namespace DebtorAddress
{
    using Newtonsoft.Json;
    using GALRIRIX.GARTARO.DBUpdate.DebtorFamily.To6300Models;

    internal class IdentityDocument
    {
        [JsonProperty("certificateType")]
        public CertificateType6200 CertificateType { get; set; }

        /// <summary>
        /// Серия
        /// </summary>
        [JsonProperty("serial")]
        public string Serial { get; set; } = string.Empty;

        /// <summary>
        /// Номер
        /// </summary>
        [JsonProperty("number")]
        public string Number { get; set; } = string.Empty;

        /// <summary>
        /// Кем выдан
        /// </summary>
        [JsonProperty("givenBy")]
        public string GivenBy { get; set; } = string.Empty;
    }
}
