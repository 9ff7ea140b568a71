// Part of the Russian Post service stand-in: the requests and answers of its calls, with the
// fields their callers set and read.
using System.Collections.Generic;

namespace GALRIRIX.GARTARO.Analytics.RussianPost.Models
{
    /// <summary>
    /// Values run 0 to 3 in declaration order, so inserting or reordering names changes the number
    /// any stored or serialized value maps to.
    /// </summary>
    public enum RussianPostPaymentMethods
    {
        Cashless,
        Stamp,
        CustomerLeneraGiroAccount,
        OnlinePaymentMark
    }

    /// <summary>
    /// Property names are lower case with underscores because JavaScriptSerializer, which
    /// JsonFunctions uses, writes each property under its own name as the JSON key.
    /// </summary>
    public class CleanAddressRequest
    {
        /// <summary>
        /// No parameterless constructor is declared, so JavaScriptSerializer cannot create this
        /// type when deserializing; it suits writing only.
        /// </summary>
        public CleanAddressRequest(string id, string original_address)
        {
            this.id = id;
            this.original_address = original_address;
        }

        public string id { get; set; }
        public string original_address { get; set; }
    }

    /// <summary>
    /// Carries the same id and original_address fields as the request, the keys by which an answer
    /// can be paired with its request.
    /// </summary>
    public class CleanAddressResponse
    {
        public string id { get; set; }
        public string original_address { get; set; }
        public string quality_code { get; set; }
        public string validation_code { get; set; }
        public string address_type { get; set; }
        /// <summary>
        /// The postal index is a string here but index_to in ShipmentRequest is an int, so copying
        /// it needs parsing: "101000" becomes 101000, and a leading zero would be lost.
        /// </summary>
        public string index { get; set; }
        public string region { get; set; }
        public string location { get; set; }
        public string area { get; set; }
        public string place { get; set; }
        public string street { get; set; }
        public string num_address_type { get; set; }
        public string house { get; set; }
        public string letter { get; set; }
        public string room { get; set; }
        public string slash { get; set; }
        public string building { get; set; }
        public string corpus { get; set; }
        public string office { get; set; }
    }

    public class CleanSenderNameRequest
    {
        public CleanSenderNameRequest(string id, string original_fio)
        {
            this.id = id;
            this.original_fio = original_fio;
        }

        public string id { get; set; }
        public string original_fio { get; set; }
    }

    public class CleanSenderNameResponse
    {
        public string id { get; set; }
        public string original_fio { get; set; }
        public string quality_code { get; set; }
    }

    public class ShipmentRequest
    {
        public long id { get; set; }
        public string barcode { get; set; }
        public string order_num { get; set; }
        public string postOfficeCode { get; set; }
        public string mail_type { get; set; }
        public string mail_category { get; set; }
        /// <summary>
        /// mail_direct is a number while mail_type and mail_category are strings, so the JSON
        /// carries it unquoted.
        /// </summary>
        public int mail_direct { get; set; }
        public string payment_method { get; set; }
        public int insr_value { get; set; }
        public bool with_simple_notice { get; set; }
        public bool with_order_of_notice { get; set; }
        /// <summary>
        /// Unlike the other fields, a nullable bool with a Pascal-case key; JavaScriptSerializer
        /// writes null as a JSON null, not by leaving the key out.
        /// </summary>
        public bool? NoReturn { get; set; }
        public string envelope_type { get; set; }
        public int mass { get; set; }
        public string recipient_name { get; set; }
        public string address_type_to { get; set; }
        public int index_to { get; set; }
        public string region_to { get; set; }
        public string location_to { get; set; }
        public string area_to { get; set; }
        public string place_to { get; set; }
        public string street_to { get; set; }
        public string num_address_type_to { get; set; }
        public string house_to { get; set; }
        public string letter_to { get; set; }
        public string room_to { get; set; }
        public string slash_to { get; set; }
        public string building_to { get; set; }
        public string corpus_to { get; set; }
        public string office_to { get; set; }
        public string comment { get; set; }
        public long total_rate_wo_vat { get; set; }
        public long total_vat { get; set; }
    }

    public class ErrorCode
    {
        public string code { get; set; }
        public string description { get; set; }
    }

    public class ShipmentError
    {
        public int position { get; set; }
        public List<ErrorCode> error_codes { get; set; }
    }

    /// <summary>
    /// Both lists start empty, so an answer whose JSON lacks a key still gives a list with Count 0
    /// instead of null.
    /// </summary>
    public class ShipmentResponse
    {
        /// <summary>
        /// Ids here are int while BatchResponse.result_ids are long, so moving a long id into this
        /// list needs an explicit cast that can overflow.
        /// </summary>
        public List<int> ResultIdList { get; set; } = new List<int>();
        public List<ShipmentError> ErrorList { get; set; } = new List<ShipmentError>();
    }

    public class Batch
    {
        public string batch_name { get; set; }
        public string postoffice_name { get; set; }
        public string list_number_date { get; set; }
        public int shipment_count { get; set; }
    }

    public class BatchResponse
    {
        public List<long> result_ids { get; set; } = new List<long>();
        public List<Batch> batches { get; set; } = new List<Batch>();
    }

    public class CheckinResponse
    {
        public string error_code { get; set; }
    }

    public class UserShippingPoint
    {
        public string OperatorPostCode { get; set; }
        public string OperatorPostAddress { get; set; }

        /// <summary>
        /// Текст для списка отделений: индекс и адрес, или один адрес, когда индекса нет
        /// </summary>
        public string ReadableName
        {
            // With OperatorPostCode "101000" and OperatorPostAddress "Москва" this gives "101000,
            // Москва"; with a null or empty code it is the address alone, which may itself be
            // null.
            get { return string.IsNullOrEmpty(OperatorPostCode) ? OperatorPostAddress : OperatorPostCode + ", " + OperatorPostAddress; }
        }
    }
}
