/*
 * Stores one postal address as separate string parts and joins the non-empty parts into one
 * comma-separated line. The constructor sets every part except AddressString to an empty string,
 * so FormatFullAddress normally sees empty rather than null values, though its empty checks also
 * cover null. While joining, FormatFullAddress calls IsFederalCity and StripCityPrefix to drop a
 * city that only repeats a federal-city subject, and StripCityPrefix uses RemovePrefix to cut the
 * matched prefix. AddressString is stored on its own and is neither built nor read by the
 * formatting.
 */
using System;
using System.Diagnostics;
using System.Linq;
using System.Reflection.Emit;
using System.Text;

namespace Addresses2
{
    class Address
    {
        /// <summary>
        /// Индекс
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string postIndex;
        public string PostIndex
        {
            get { return postIndex; }
            set { postIndex = value; }
        }

        /// <summary>
        /// Субъект
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string subject;
        public string Subject
        {
            get { return subject; }
            set { subject = value; }
        }

        /// <summary>
        /// Район
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string area;
        public string Area
        {
            get { return area; }
            set { area = value; }
        }

        /// <summary>
        /// Город
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string city;
        public string City
        {
            get { return city; }
            set { city = value; }
        }

        /// <summary>
        /// Улица
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string street;
        public string Street
        {
            get { return street; }
            set { street = value; }
        }

        /// <summary>
        /// Дом
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string house;
        public string House
        {
            get { return house; }
            set { house = value; }
        }

        /// <summary>
        /// Здание
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string building;
        public string Building
        {
            get { return building; }
            set { building = value; }
        }

        /// <summary>
        /// Корпус
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string housing;
        public string Housing
        {
            get { return housing; }
            set { housing = value; }
        }

        /// <summary>
        /// Квартира
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string office;
        public string Office
        {
            get { return office; }
            set { office = value; }
        }

        /// <summary>
        /// Полный адрес
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string addressString;
        /// <summary>
        /// Left null by the constructor, unlike the other parts, and never derived from them.
        /// </summary>
        public string AddressString
        {
            get { return addressString; }
            set { addressString = value; }
        }

        /// <summary>
        /// Код региона
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string regionCode;
        public string RegionCode
        {
            get { return regionCode; }
            set { regionCode = value; }
        }

        /// <summary>
        /// Страна
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string country = String.Empty;
        /// <summary>
        /// Set to empty by its field initializer rather than in the constructor; FormatFullAddress
        /// places it right after the post index.
        /// </summary>
        public string Country { get { return country; } set { country = value; } }

        public Address()
        {
            PostIndex = String.Empty;
            Subject = string.Empty;
            Area = string.Empty;
            City = string.Empty;
            Street = string.Empty;
            House = string.Empty;
            Building = string.Empty;
            Housing = string.Empty;
            Office = string.Empty;
            RegionCode = String.Empty;
        }

        /// <summary>
        /// Appends each non-empty part followed by ", " in a fixed order: index, country, subject,
        /// area, city, street, house, building, housing, office. Office gets no separator, and the
        /// final Trim clears whatever separator is left at the end.
        /// </summary>
        public string FormatFullAddress()
        {
            StringBuilder builder = new StringBuilder();
            if (!String.IsNullOrEmpty(PostIndex))
                builder.Append(PostIndex + ", ");
            if (!String.IsNullOrEmpty(Country))
                builder.Append(Country + ", ");
            if (!String.IsNullOrEmpty(Subject))
                builder.Append(Subject + ", ");
            if (!String.IsNullOrEmpty(Area))
                builder.Append(Area + ", ");
            // Example: Subject "Москва" and City "г. Москва" both strip to "Москва", and the
            // subject matches IsFederalCity, so the city is skipped; with City "Химки" the names
            // differ and the city is kept. This check needs a subject, so the else branch handles
            // a city with no subject.
            if (!String.IsNullOrEmpty(City) && !string.IsNullOrEmpty(Subject))
            {
                string subjectName = StripCityPrefix(Subject);
                string cityName = StripCityPrefix(City);

                //  Город не повторяется для городов федерального значения (чтобы не было "Москва, город Москва").
                if (!IsFederalCity(Subject) || cityName != subjectName)
                {
                    builder.Append(City + ", ");
                }
            }
            else if (!string.IsNullOrEmpty(City))
            {
                builder.Append(City + ", ");
            }

            if (!String.IsNullOrEmpty(Street))
                builder.Append(Street + ", ");
            if (!String.IsNullOrEmpty(House))
                builder.Append(House + ", ");
            if (!String.IsNullOrEmpty(Building))
                builder.Append(Building + ", ");
            if (!String.IsNullOrEmpty(Housing))
                builder.Append(Housing + ", ");
            if (!String.IsNullOrEmpty(Office))
                builder.Append(Office);
            // Trim works only at the edges, in both directions: for example, "101000" and City
            // "Химки" with the later parts empty give "101000, Химки, ", which becomes "101000,
            // Химки".
            return builder.ToString().Trim(',', ' ');
        }

        /// <summary>
        /// Москва, Санкт-Петербург, Севастополь, Байконур.
        /// </summary>
        public static bool IsFederalCity(string value)
        {
            // This is a case-insensitive substring match, not a whole-word match, so any value
            // containing one of these names matches, for example "г. Москва". A null value makes
            // Regex.IsMatch throw, which FormatFullAddress avoids by checking Subject first.
            return System.Text.RegularExpressions.Regex.IsMatch(value, "москва|санкт-петербург|севастополь|байконур", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
        }

        private string StripCityPrefix(string value)
        {
            // Null and empty values come back unchanged; any other result is trimmed of outer
            // whitespace.
            if (String.IsNullOrEmpty(value)) return value;

            string trimmed = value.Trim();

            // The prefix is looked for in a lowercased copy, so "Г. " and "г. " both match, but it
            // is cut from the original-case string. This works because the matched Cyrillic
            // letters keep one character each when lowercased.
            string lowerValue = trimmed.ToLower();
            string[] prefixes = { "город ", "гор. ", "гор ", "г. ", "г " };

            // Only the first matching prefix is removed. Every prefix ends in a space, so a name
            // such as "Горки" is not taken for a prefix.
            string prefix = prefixes.FirstOrDefault(p => lowerValue.StartsWith(p));
            if (prefix != null)
            {
                return RemovePrefix(prefix, trimmed);
            }
            else
            {
                return trimmed;
            }
        }

        private string RemovePrefix(string prefix, string value)
        {
            // The value must start with a prefix of this length. The second argument is the
            // remaining length, so "город Москва" minus "город " (6 characters) gives "Москва".
            return value.Substring(prefix.Length, value.Length - prefix.Length);
        }
    }
}
