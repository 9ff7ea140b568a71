/*
 * Describes an attached document by name, number, date and file path. The date goes through
 * NullableDateConverter, so it reads and writes as dd.MM.yyyy text.
 */
using Converters;
using Newtonsoft.Json;
using System;

namespace DebtorAddress
{
    internal class DocumentInfo
    {
        [JsonProperty("name")]
        public string Name { get; set; }

        [JsonProperty("number")]
        public string Number { get; set; }

        [JsonProperty("date")]
        [JsonConverter(typeof(NullableDateConverter))]
        public DateTime? Date { get; set; }

        [JsonProperty("docFilePath")]
        public string DocFilePath { get; set; }
                
    }
}
