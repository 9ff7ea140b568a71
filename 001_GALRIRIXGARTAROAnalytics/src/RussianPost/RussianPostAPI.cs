// Stand-in for the Russian Post online shipping service (an outside service): it keeps the tokens
// it is given, but with no connection to the service every request fails with a WebException,
// which its callers log and report; the online balance counts as not connected.
using System.Collections.Generic;
using System.Net;
using GALRIRIX.GARTARO.Analytics.RussianPost.Models;

namespace GALRIRIX.GARTARO.Analytics.RussianPost
{
    public class RussianPostAPI
    {
        private static string _apiToken = string.Empty;
        private static string _userToken = string.Empty;

        public static void SetTokens(string apiToken, string userToken)
        {
            _apiToken = apiToken ?? string.Empty;
            _userToken = userToken ?? string.Empty;
        }

        public static bool OnlineBalanceEnabled
        {
            get { return false; }
        }

        private static WebException NoConnection()
        {
            return new WebException("Нет связи с сервисом Почты России", WebExceptionStatus.ConnectFailure);
        }

        public static ShipmentResponse CreateShipment(string shipments) { throw NoConnection(); }

        public static void DeleteShipments(string ids) { throw NoConnection(); }

        public List<CleanAddressResponse> CleanAddress(string addresses) { throw NoConnection(); }

        public List<CleanSenderNameResponse> CleanSenderName(string senderNames) { throw NoConnection(); }

        public BatchResponse CreateBatch(string shipmentIds, string sendingDate) { throw NoConnection(); }

        public CheckinResponse BatchCheckin(string batchName) { throw NoConnection(); }

        public ShipmentResponse DeleteShipmentsFromBatch(string shipmentIds) { throw NoConnection(); }

        public void SetSendingDateForBatch(string batchName, int day, int month, int year) { throw NoConnection(); }

        public string GetZipFilesForBatch(string directoryPath, string batchName, string sendingDate) { throw NoConnection(); }

        public List<ShipmentRequest> GetShipmentsByBatchName(string batchName) { throw NoConnection(); }

        public Batch GetBatchByName(string batchName) { throw NoConnection(); }

        public List<UserShippingPoint> GetUserShippingPoints() { throw NoConnection(); }
    }
}
