/*
 * JSON model of passport details whose two dates go through NullableDateConverter. The dates
 * therefore travel as day.month.year strings, and invalid dates are read as null. ToString builds
 * a one-line Russian description from whichever fields are filled in, adding separators only
 * between parts that are present.
 */
namespace DebtorAddress
{
    using System;
    using Newtonsoft.Json;
    using Addresses;

    internal class PassportData
    {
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
        /// Код подразделения
        /// </summary>
        [JsonProperty("givenCode")]
        public string GivenCode { get; set; } = string.Empty;

        /// <summary>
        /// Кем выдан
        /// </summary>
        [JsonProperty("givenBy")]
        public string GivenBy { get; set; } = string.Empty;

        /// <summary>
        /// Дата выдачи
        /// </summary>
        [JsonConverter(typeof(NullableDateConverter))]
        [JsonProperty("givenDate")]
        public DateTime? GivenDate { get; set; } = null;

        /// <summary>
        /// Дата рождения
        /// </summary>
        [JsonConverter(typeof(NullableDateConverter))]
        [JsonProperty("birthDate")]
        public DateTime? BirthDate { get; set; } = null;

        /// <summary>
        /// Место рождения
        /// </summary>
        [JsonProperty("birthPlace")]
        public string BirthPlace { get; set; } = string.Empty;

        public override string ToString()
        {
            string result = string.Empty;
            // The issue date uses the current culture's short date pattern, not the converter's
            // format. A missing date becomes empty and is then skipped like any empty field.
            string givenDate = GivenDate.HasValue ? GivenDate.Value.ToShortDateString() : string.Empty;

            if (!string.IsNullOrEmpty(this.Serial))
                result = $"серия {this.Serial}";

            if (!string.IsNullOrEmpty(this.Number))
            {
                if (!string.IsNullOrEmpty(result))
                    result += ", ";
                result += $"номер {this.Number}";
            }

            // A single comma separates the series/number group from the issuer/date group, and
            // only when both groups have content. Issuer and date are joined by a space instead.
            if ((!string.IsNullOrEmpty(GivenBy) || !string.IsNullOrEmpty(givenDate)) && !string.IsNullOrEmpty(result))
                result += ", ";

            if (!string.IsNullOrEmpty(GivenBy))
                result += $"выдан {GivenBy}";

            if (!string.IsNullOrEmpty(givenDate))
            {
                if (!string.IsNullOrEmpty(GivenBy))
                    result += " ";

                result += givenDate;
            }

            // For Serial "1234", Number "567890", an empty issuer, no date and GivenCode
            // "770-001", the result is "серия 1234, номер 567890, код подразделения 770-001".
            if (!string.IsNullOrEmpty(GivenCode))
            {
                if (!string.IsNullOrEmpty(result))
                    result += ", ";

                result += $"код подразделения {GivenCode}";
            }

            return result;
        }
    }
}
