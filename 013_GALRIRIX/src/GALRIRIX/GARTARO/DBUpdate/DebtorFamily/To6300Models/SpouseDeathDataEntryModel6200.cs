/*
 * Holds the entry for a spouse's death: the date and the document with its genitive form, series,
 * number and issuer. Newtonsoft.Json maps each field to the key in its attribute, and DeathDate
 * goes through NullableDateConverter. The document title starts as a fixed Russian value; all
 * other fields start null.
 */
using Converters;
using Newtonsoft.Json;
using System;

namespace GALRIRIX.GARTARO.DBUpdate.DebtorFamily.To6300Models
{
    public class SpouseDeathDataEntryModel6200
    {
        [JsonConverter(typeof(NullableDateConverter))]
        [JsonProperty("deathDate")]
        public DateTime? DeathDate
        {
            get => this.deathDate;
            set => this.deathDate = value;
        }

        [JsonProperty("document")]
        public string Document
        {
            get => this.document;
            set => this.document = value;
        }

        /// <summary>
        /// Stored separately; it is neither derived from Document nor updated when Document
        /// changes.
        /// </summary>
        [JsonProperty("documentGenitive")]
        public string DocumentGenitive
        {
            get => this.documentGenitive;
            set => this.documentGenitive = value;
        }

        [JsonProperty("series")]
        public string Series
        {
            get => this.series;
            set => this.series = value;
        }

        [JsonProperty("number")]
        public string Number
        {
            get => this.number;
            set => this.number = value;
        }

        [JsonProperty("given")]
        public string Given
        {
            get => this.given;
            set => this.given = value;
        }

        private DateTime? deathDate;

        private string documentGenitive;

        private string series;

        private string number;

        private string given;

        /// <summary>
        /// Default title used until a caller or the JSON sets Document.
        /// </summary>
        private string document = "Свидетельство о смерти";
    }
}
