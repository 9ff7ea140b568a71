/*
 * Holds the parts of an address and joins them into one comma-separated line. The constructor and
 * initializer give every part except AddressString an empty string, so the builder only checks for
 * empty values. Repeating the city is avoided when the region is itself one of the federal cities.
 */
namespace Addresses3
{
    using System.Linq;
    using System.Text;
    using System.Text.RegularExpressions;

    internal class Address
    {
        public string PostIndex { get; set; }

        public string Subject { get; set; }//Регион
        public string Area { get; set; }//Район
        public string City { get; set; }
        public string Street { get; set; }
        public string House { get; set; }
        public string Building { get; set; }
        public string Housing { get; set; }
        public string Office { get; set; }

        public string AddressString { get; set; }

        public string RegionCode { get; set; }
        public string Country { get; set; } = string.Empty;

        /// <summary>
        /// AddressString is left null here, and Country gets its empty default from its
        /// initializer.
        /// </summary>
        public Address()
        {
            PostIndex = string.Empty;
            Subject = string.Empty;
            Area = string.Empty;
            City = string.Empty;
            Street = string.Empty;
            House = string.Empty;
            Building = string.Empty;
            Housing = string.Empty;
            Office = string.Empty;
            RegionCode = string.Empty;
        }

        /// <summary>
        /// Appends each non-empty part with ", " in a fixed order: postcode, country, subject,
        /// area, city, street, house, building, housing, office. It then trims commas and spaces
        /// from both ends, which removes the trailing separator.
        /// </summary>
        public string BuildFullAddress()
        {
            StringBuilder sb = new StringBuilder();

            if (!string.IsNullOrEmpty(PostIndex)) sb.Append(PostIndex + ", ");
            if (!string.IsNullOrEmpty(Country)) sb.Append(Country + ", ");
            if (!string.IsNullOrEmpty(Subject)) sb.Append(Subject + ", ");
            if (!string.IsNullOrEmpty(Area)) sb.Append(Area + ", ");
            // The city is dropped only when the subject names a federal city and both values match
            // after prefix removal. For example, Subject "г. Москва" and City "Москва" both reduce
            // to "Москва", so the city is skipped. The == comparison is case-sensitive, so a City
            // of "москва" would still be appended.
            if (!string.IsNullOrEmpty(City) && !string.IsNullOrEmpty(Subject))
            {
                string cityTestOfRegionRemoved = RemoveCityPrefix(Subject);
                string cityTestOfCityRemoved = RemoveCityPrefix(City);

                if ((IsCapitalCity(Subject) && cityTestOfRegionRemoved== cityTestOfCityRemoved) == false)
                {
                    sb.Append(City + ", ");
                }
            }
            else if (!string.IsNullOrEmpty(City))
                sb.Append(City + ", ");
            if (!string.IsNullOrEmpty(Street)) sb.Append(Street + ", ");
            if (!string.IsNullOrEmpty(House)) sb.Append(House + ", ");
            if (!string.IsNullOrEmpty(Building)) sb.Append($"{Building}, ");
            if (!string.IsNullOrEmpty(Housing)) sb.Append($"{Housing}, ");
            if (!string.IsNullOrEmpty(Office)) sb.Append(Office);

            string s = sb.ToString().Trim(new char[] { ',', ' ' });

            return s;
        }


        /// <summary>
        /// The match is a case-insensitive substring search, so a prefixed value such as "г.
        /// Москва" also counts.
        /// </summary>
        public static bool IsCapitalCity(string value)
        {
            return Regex.IsMatch(value, @"москва|санкт-петербург|севастополь|байконур", RegexOptions.IgnoreCase);

        }

        /// <summary>
        /// Matches prefixes against a lower-cased copy but cuts them from the trimmed original,
        /// which keeps the original casing. Null or empty input comes back unchanged.
        /// </summary>
        private string RemoveCityPrefix(string value)
        {
            if (string.IsNullOrEmpty(value))
                return value;

            string result = value.Trim();
            string normalized = result.ToLower();

            string[] cityPrefixes = new string[] { "город ", "гор. ", "гор ", "г. ", "г " };

            string prefix = cityPrefixes.FirstOrDefault(normalized.StartsWith);

            if (prefix != null)
            {
                return GetStringFromEndPos(prefix, result);
            }
            else
            {
                return result;
            }
        }

        private string GetStringFromEndPos(string inputPrefix, string inputString)
        {
            return inputString.Substring(inputPrefix.Length, inputString.Length - inputPrefix.Length);
        }
    }
}
