/*
 * Holds a spouse's passport fields mapped to JSON keys through Newtonsoft.Json. Every field, the
 * date included, is a plain string that starts null.
 */
using Newtonsoft.Json;

namespace GALRIRIX.GARTARO.DBUpdate.DebtorFamily.To6300Models
{
    public class SpousePassport6200
    {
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

        [JsonProperty("code")]
        public string Code
        {
            get => this.code;
            set => this.code = value;
        }

        /// <summary>
        /// Kept as raw text with no date converter, unlike the passport dates, so it is neither
        /// parsed nor checked and keeps whatever format the JSON carries.
        /// </summary>
        [JsonProperty("date")]
        public string Date
        {
            get => this.date;
            set => this.date = value;
        }

        private string series;

        private string number;

        private string given;

        private string code;

        private string date;
    }
}
