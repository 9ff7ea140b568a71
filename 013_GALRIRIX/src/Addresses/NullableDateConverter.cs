/*
 * Converts nullable dates between JSON strings and DateTime? values, using Russian culture rules
 * for both directions. Reading tries the listed exact day.month.year patterns first, then a
 * general parse. Missing or unparsable text yields null instead of an error. Writing emits the
 * primary four-digit-year pattern, and writes JSON null for both null and DateTime.MinValue.
 */
namespace Addresses
{
    using System;
    using System.Globalization;
    using Newtonsoft.Json;

    internal class NullableDateConverter : JsonConverter<DateTime?>
    {
        protected string[] dateFormats = new string[] { "dd.MM.yyyy", "dd.MM.yy" };
        protected string primaryDateFormat = "dd.MM.yyyy";
        protected IFormatProvider formatProvider = new CultureInfo("ru-RU");
        protected DateTimeStyles parseStyles = DateTimeStyles.None;

        public override DateTime? ReadJson(JsonReader reader, Type objectType, DateTime? existingValue, bool hasExistingValue, JsonSerializer serializer)
        {
            string text = reader.Value?.ToString();
            // Activator.CreateInstance on the Nullable<DateTime> type returns null, so this path
            // and the final return give no date.
            if (text == null)
                return (DateTime?)Activator.CreateInstance(objectType);

            DateTime date;
            if (DateTime.TryParseExact(text, dateFormats, formatProvider, parseStyles, out date)
                || DateTime.TryParse(text, formatProvider, parseStyles, out date))
                return date;

            return (DateTime?)Activator.CreateInstance(objectType);
        }

        public override void WriteJson(JsonWriter writer, DateTime? value, JsonSerializer serializer)
        {
            if (value.HasValue)
            {
                DateTime date = value.Value;
                // MinValue counts as no date, so writing it and reading it back gives null.
                if (date != DateTime.MinValue)
                    serializer.Serialize(writer, date.ToString(primaryDateFormat, formatProvider));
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
