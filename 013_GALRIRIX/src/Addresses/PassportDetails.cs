/*
 * Holds passport fields bound to JSON keys and formats them into one readable line. The two
 * nullable dates are read and written through a custom date converter. ToString joins only the
 * non-empty parts in a fixed order: serial, number, issuer with issue date, then subdivision code.
 * It puts ", " only between parts that are present.
 */
using System;
using Newtonsoft.Json;

namespace Addresses
{
    internal class PassportDetails
    {
        [JsonProperty("serial")]
        public string Serial { get; set; } = string.Empty;

        [JsonProperty("number")]
        public string Number { get; set; } = string.Empty;

        [JsonProperty("givenCode")]
        public string GivenCode { get; set; } = string.Empty;

        [JsonProperty("givenBy")]
        public string GivenBy { get; set; } = string.Empty;

        [JsonConverter(typeof(global::Converters.NullableDateConverter))]
        [JsonProperty("givenDate")]
        public DateTime? GivenDate { get; set; }

        [JsonConverter(typeof(global::Converters.NullableDateConverter))]
        [JsonProperty("birthDate")]
        public DateTime? BirthDate { get; set; }

        [JsonProperty("birthPlace")]
        public string BirthPlace { get; set; } = string.Empty;

        public override string ToString()
        {
            var text = string.Empty;
            // A missing GivenDate becomes an empty string, so it is skipped just like a blank
            // issuer. The text follows the current culture's short date format.
            var givenDate = GivenDate.HasValue ? GivenDate.Value.ToShortDateString() : string.Empty;
            var hasGivenBy = !string.IsNullOrEmpty(GivenBy);
            var hasGivenDate = !string.IsNullOrEmpty(givenDate);

            if (!string.IsNullOrEmpty(Serial))
            {
                text = "серия " + Serial;
            }

            if (!string.IsNullOrEmpty(Number))
            {
                if (text.Length > 0)
                {
                    text += ", ";
                }
                text += "номер " + Number;
            }

            // One separator goes in front of the issuer/date group, whether one or both are
            // present. For example, with only Serial "12" and a GivenDate set, the result is
            // "серия 12, " followed by the date.
            if ((hasGivenBy || hasGivenDate) && text.Length > 0)
            {
                text += ", ";
            }

            if (hasGivenBy)
            {
                text += "выдан " + GivenBy;
            }

            if (hasGivenDate)
            {
                // The issuer and the date are joined by a space, not a comma, so they read as one
                // phrase.
                if (hasGivenBy)
                {
                    text += " ";
                }
                text += givenDate;
            }

            // The subdivision code always comes last. It gets a leading ", " only if something
            // came before it.
            if (!string.IsNullOrEmpty(GivenCode))
            {
                if (text.Length > 0)
                {
                    text += ", ";
                }
                text += "код подразделения " + GivenCode;
            }

            return text;
        }
    }
}
