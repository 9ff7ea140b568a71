/*
 * Converts between JSON text and nullable dates for Newtonsoft.Json. It reads day.month.year
 * strings in Russian culture and writes dates back as dd.MM.yyyy. Input that is missing or cannot
 * be parsed becomes no date rather than an error.
 */
using System;
using System.Globalization;
using Newtonsoft.Json;

namespace Converters
{
    internal class NullableDateConverter : JsonConverter<DateTime?>
    {
        /// <summary>
        /// TryParseExact tries these patterns in order, so "05.03.24" matches the two-digit-year
        /// pattern and yields day 5 of month 3.
        /// </summary>
        protected string[] dateFormats = { "dd.MM.yyyy", "dd.MM.yy" };
        protected string dateFormat = "dd.MM.yyyy";
        protected IFormatProvider formatProvider = new CultureInfo("ru-RU"); 
        protected DateTimeStyles dateStyles = DateTimeStyles.None;

        public override DateTime? ReadJson(JsonReader reader, Type objectType, DateTime? existingValue, bool hasExistingValue,
            JsonSerializer serializer)
        {
            string value = reader.Value?.ToString();
            if (value == null)
            {
                return (DateTime?)Activator.CreateInstance(objectType);
            }

            DateTime date = DateTime.MinValue;

            // The exact patterns are tried first and the culture's general parser is the fallback.
            // The value is dropped only if both fail.
            if (DateTime.TryParseExact(value, dateFormats, formatProvider, dateStyles, out date) ||
                DateTime.TryParse(value, formatProvider, dateStyles, out date))
            {
                return date;
            }

            return (DateTime?)Activator.CreateInstance(objectType);
        }
        

        public override void WriteJson(JsonWriter writer, DateTime? value, JsonSerializer serializer)
        {
            if (value.GetType().Equals(typeof(DateTime)))
            {
                var date = value.Value;
                // DateTime.MinValue is written as JSON null instead of as a date string, so
                // reading it back gives no date.
                if (date != DateTime.MinValue) 
                    serializer.Serialize(writer, date.ToString(dateFormat, formatProvider)); 
                else 
                    serializer.Serialize(writer, null);

            }
            else
            {
                serializer.Serialize(writer, null);
            }
        }
    }
}
