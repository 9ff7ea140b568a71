/*
 * Holds a postal address that Newtonsoft.Json maps to and from the JSON keys named in the
 * attributes, and builds one display line from its parts. The four text parts and the region code
 * sit in private fields behind plain get/set properties with no checks. FullAddress has no setter
 * and no field: it is recomputed on every read, so it always matches the current parts.
 */
using System.Collections.Generic;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace DebtorAddress
{
    internal class Address
    {
        [JsonProperty("postIndex")]
        public string PostIndex
        {
            get => this.postIndex;
            set => this.postIndex = value;
        }

        [JsonProperty("region")]
        public string Region
        {
            get => this.region;
            set => this.region = value;
        }

        [JsonProperty("city")]
        public string City
        {
            get => this.city;
            set => this.city = value;
        }

        /// <summary>
        /// The JSON key must match the incoming key "aaddress" exactly as spelled here, or this
        /// part stays null after reading.
        /// </summary>
        [JsonProperty("aaddress")]
        public string AAddress
        {
            get => this.aAddress;
            set => this.aAddress = value;
        }

        /// <summary>
        /// Nullable, so a missing or null key gives null rather than 0; it takes no part in
        /// FullAddress.
        /// </summary>
        [JsonProperty("regionCode")]
        public int? RegionCode
        {
            get => this.regionCode;
            set => this.regionCode = value;
        }

        [JsonProperty("fullAddress")]
        public string FullAddress
        {
            get
            {
                // Adds the non-empty parts in a fixed order and joins them with ", ", so null or
                // empty parts leave no doubled commas; e.g. PostIndex "101000", Region null, City
                // "X", AAddress "" gives "101000, X", and all parts empty give "".
                var list = new List<string>();
                if (!string.IsNullOrEmpty(PostIndex))
                {
                    list.Add(PostIndex);
                }

                if (!string.IsNullOrEmpty(Region))
                {
                    list.Add(Region);
                }

                if (!string.IsNullOrEmpty(City))
                {
                    list.Add(City);
                }

                if (!string.IsNullOrEmpty(AAddress))
                {
                    list.Add(AAddress);
                }

                return string.Join(", ", list);
            }
        }


        private string postIndex;

        private string region;

        private string city;

        private string aAddress;

        private int? regionCode;
    }
}
