using DebtorFinance;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace GALRIRIX.GARTARO.DBUpdate.DebtorFamily
{
    /// <summary>
    /// Reads a debtor's json whose spouse addresses are in the legacy shape: a plain text address, or
    /// the parts of the older address model (subject, area, street, house, ..., a text region code).
    /// Each such address is put into the present shape (postIndex, region, city, aaddress,
    /// regionCode) before the json is read as usual.
    /// </summary>
    internal static class LegacyAddressConverter
    {
        public static DebtorData2 ConvertToSpouseDebtorInfoModel(string json)
        {
            var root = JObject.Parse(json);
            if (root["spouses"] is JArray spouses)
            {
                foreach (var spouse in spouses)
                {
                    var address = spouse["address"];
                    if (address == null || address.Type == JTokenType.Null) continue;
                    spouse["address"] = address.Type == JTokenType.String
                        ? new JObject { ["aaddress"] = address }
                        : ToPresentAddress(address.ToObject<Addresses2.Address>());
                }
            }
            return root.ToObject<DebtorData2>();
        }

        private static JObject ToPresentAddress(Addresses2.Address old)
        {
            int? regionCode = int.TryParse(old.RegionCode, out int code) ? code : (int?)null;
            return JObject.FromObject(new DebtorAddress.Address
            {
                PostIndex = old.PostIndex,
                Region = old.Subject,
                City = old.City,
                AAddress = string.IsNullOrEmpty(old.AddressString) ? old.FormatFullAddress() : old.AddressString,
                RegionCode = regionCode,
            });
        }
    }
}
