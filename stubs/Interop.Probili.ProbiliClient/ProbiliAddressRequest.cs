// Stand-in for the address service client (not to be had): Interop.Probili.ProbiliClient.ProbiliAddressRequest.
// The service can't be reached here, so a request answers an address without parts and the callers
// keep the text they have. Callers: 010 EnvelopeBuilder, PacketRequestForm, CreditorsNotificationForm.
using System;
using System.Linq;
using System.Net;
using Interop.Probili.ProbiliClient.Model;

namespace Interop.Probili.ProbiliClient
{
    public class ProbiliAddressRequest
    {
        public ProbiliAddressRequest(string serviceUrl, string licenseId, IWebProxy proxy)
        {
        }

        /// <summary>Only the new postal form of the envelope asks the service, and only for an address.</summary>
        public static bool CheckNeedRequest(string address, bool newPostAddressForm)
        {
            return newPostAddressForm && !string.IsNullOrWhiteSpace(address);
        }

        public ProbiliAddress RequestAddressModel(string address)
        {
            return new ProbiliAddress();
        }

        /// <summary>The address in envelope order, from the smallest part to the largest: "г Москва, ул Ленина, д 5" → "д 5, ул Ленина, г Москва".</summary>
        public string GetInverseAddressForEnvelope(ProbiliAddress address)
        {
            if (address == null || string.IsNullOrEmpty(address.FullAddress)) return string.Empty;
            return string.Join(", ", address.FullAddress.Split(',').Select(part => part.Trim()).Where(part => part.Length > 0).Reverse());
        }
    }
}
