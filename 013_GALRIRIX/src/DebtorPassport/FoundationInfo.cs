/*
 * JSON model pairing an income foundation kind with its date. Both start as null, and the date is
 * read and written through NullableDateConverter as a day.month.year string.
 */
namespace DebtorPassport
{
    using System;
    using Newtonsoft.Json;
    using Addresses;
    using Debtor;

    internal class FoundationInfo
    {
        /// <summary>
        /// Тип доходов
        /// </summary>
        [JsonProperty("foundationType")]
        public FoundationKind? FoundationType { get; set; } = null;

        /// <summary>
        /// Дата основания дохода
        /// </summary>
        [JsonConverter(typeof(NullableDateConverter))]
        [JsonProperty("foundationDate")]
        public DateTime? FoundationDate { get; set; } = null;
    }
}
