/*
 * Describes one claim with decimal sums, int ordering fields and text fields, and nests its
 * ClaimHistoryFAFLModel entries in a list supplied by System.Collections.Generic.
 */
using System.Collections.Generic;

namespace GALRIRIX.GARTARO.Model.FAPhysics
{
    public class CreditorClaimFafLmodel
    {
        public decimal ClaimSum { get; set; }
        public int Queue {get; set; }
        public int Part { get; set; }
        /// <summary>
        /// SumPaid is stored on its own, and nothing here totals the ClaimHistory amounts into it.
        /// </summary>
        public decimal SumPaid { get; set; }
        public string ClaimName { get; set; }
        public long NumberLine { get; set; }
        public string Commitment { get; set; }
        public string Claim { get; set; }
        public string Reason { get; set; }
        /// <summary>
        /// Starts as null rather than an empty list, so a list must be assigned before entries are
        /// added.
        /// </summary>
        public List<ClaimHistoryFAFLModel> ClaimHistory { get; set; }
    }
}
