namespace Addresses2
{
    using Newtonsoft.Json;
    using Addresses;

    /// <summary>
    /// Unlike the other models, these properties have no initialisers, so absent JSON fields stay
    /// null.
    /// </summary>
    internal class Document
    {
        /// <summary>
        /// Наименование документа
        /// </summary>
        [JsonProperty("name")]
        public string Name { get; set; }

        /// <summary>
        /// Номер документа
        /// </summary>
        [JsonProperty("number")]
        public string Number { get; set; }

        /// <summary>
        /// Дата документа
        /// </summary>
        [JsonConverter(typeof(NullableDateConverter))]
        [JsonProperty("date")]
        public System.DateTime? Date { get; set; }

        /// <summary>
        /// Файл документа
        /// </summary>
        [JsonProperty("docFilePath")]
        public string DocFilePath { get; set; }

    }
}
