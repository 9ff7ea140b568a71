/*
 * Pairs a decimal paid amount with a string date, and neither is validated.
 */
namespace GALRIRIX.GARTARO.Model.FAPhysics
{
    public class ClaimHistoryFAFLModel
    {
        public decimal SumPaid { get; set; }
        public string DateIn { get; set; }

    }
}
