/*
 * Creditor side of ArbitrData: creditors grouped per contact, plus the non-monetary and payment
 * lists taken over unchanged from the source.
 */
using System.Collections.Generic;

namespace GALRIRIX.GARTARO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization.Arbitr
{
    public class ArbitrCreditorsSection
    {

        public IList<ArbitrCreditorMonetary> creditors;
        public IList<CreditorsNonMonetary> nonMonetary;
        public IList<CreditorsPayments> payments;

    }
}
