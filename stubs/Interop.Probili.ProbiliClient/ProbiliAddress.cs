// Stand-in for the address service client (not to be had): Interop.Probili.ProbiliClient.Model.ProbiliAddress,
// an address as the service answers it, its parts from the largest (region) to the smallest.
// Callers: 010 EnvelopeBuilder, PacketRequestForm, CreditorsNotificationForm.
namespace Interop.Probili.ProbiliClient.Model
{
    public class ProbiliAddress
    {
        /// <summary>The whole address, parts separated by ", "; empty when the service gave none.</summary>
        public string FullAddress { get; set; } = string.Empty;
    }
}
