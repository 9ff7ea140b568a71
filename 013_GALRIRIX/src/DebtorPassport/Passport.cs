/*
 * Holds passport data mapped to JSON keys through Newtonsoft.Json, with both dates read and
 * written by NullableDateConverter. String fields start as empty strings and dates as null.
 * ToString joins the serial, number, issuer, issue date and division code into one Russian line,
 * skipping missing parts; birth date and place are not included.
 */
using Converters;
using Newtonsoft.Json;
using System;

namespace DebtorPassport
{
    internal class Passport
    {
        [JsonProperty("serial")]
        public string Serial
        {
            get => this.serial;
            set => this.serial = value;
        }

        public override string ToString()
        {
            var text = string.Empty;
            // Formatted with the current culture's short date pattern, so the same date can print
            // differently on another machine.
            var text2 = (GivenDate != null) ? GivenDate.Value.ToShortDateString() : string.Empty;
            if (!string.IsNullOrEmpty(Serial))
            {
                text = "серия " + Serial;
            }

            if (!string.IsNullOrEmpty(Number))
            {
                if (!string.IsNullOrEmpty(text))
                {
                    text += ", ";
                }

                text = text + "номер " + Number;
            }

            // Adds one comma before the issued block, only when something already precedes it and
            // the issuer or the date is present, so the line never starts with a comma.
            if ((!string.IsNullOrEmpty(GivenBy) || !string.IsNullOrEmpty(text2)) && !string.IsNullOrEmpty(text))
            {
                text += ", ";
            }

            if (!string.IsNullOrEmpty(GivenBy))
            {
                text = text + "выдан " + GivenBy;
            }

            // With Serial "12", Number "34", no GivenBy and a date, the result is "серия 12, номер
            // 34, " followed by the date; a space is put between issuer and date only when both
            // exist.
            if (!string.IsNullOrEmpty(text2))
            {
                if (!string.IsNullOrEmpty(GivenBy))
                {
                    text += " ";
                }

                text += text2;
            }

            // When only GivenCode is set, no comma is added and the result is "код подразделения "
            // plus the code; with every part empty the method returns "".
            if (!string.IsNullOrEmpty(GivenCode))
            {
                if (!string.IsNullOrEmpty(text))
                {
                    text += ", ";
                }

                text = text + "код подразделения " + GivenCode;
            }

            return text;
        }

        [JsonProperty("number")]
        public string Number
        {
            get => this.number;
            set => this.number = value;
        }

        [JsonProperty("givenCode")]
        public string GivenCode
        {
            get => this.givenCode;
            set => this.givenCode = value;
        }

        [JsonProperty("givenBy")]
        public string GivenBy
        {
            get => this.givenBy;
            set => this.givenBy = value;
        }

        [JsonConverter(typeof(NullableDateConverter))]
        [JsonProperty("givenDate")]
        public DateTime? GivenDate
        {
            get => this.givenDate;
            set => this.givenDate = value;
        }

        [JsonConverter(typeof(NullableDateConverter))]
        [JsonProperty("birthDate")]
        public DateTime? BirthDate
        {
            get => this.birthDate;
            set => this.birthDate = value;
        }

        [JsonProperty("birthPlace")]
        public string BirthPlace
        {
            get => this.birthPlace;
            set => this.birthPlace = value;
        }

        private string serial = string.Empty;

        private string number = string.Empty;

        private string givenCode = string.Empty;

        private string givenBy = string.Empty;

        private DateTime? givenDate = null;

        private DateTime? birthDate = null;

        private string birthPlace = string.Empty;
    }
}
