/*
 * Pairs an optional foundation kind with an optional date. Both stay null when absent, and the
 * date passes through the nullable date converter.
 */
using System;
using Newtonsoft.Json;

namespace DebtorPassport
{
    internal class Foundation
    {
        [JsonProperty("foundationType")]
        public global::Addresses.FoundationKind? FoundationType { get; set; } = null;

        [JsonConverter(typeof(global::Converters.NullableDateConverter))]
        [JsonProperty("foundationDate")]
        public DateTime? FoundationDate { get; set; }
    }
}
