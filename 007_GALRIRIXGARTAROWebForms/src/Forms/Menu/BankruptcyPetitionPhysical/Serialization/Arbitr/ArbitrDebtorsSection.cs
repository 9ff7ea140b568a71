/*
 * Debtor side of ArbitrData: debtors grouped per contact, with the non-monetary and payment lists
 * passed through as they are.
 */
using System.Collections.Generic;

namespace GALRIRIX.GARTARO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization.Arbitr
{
    public class ArbitrDebtorsSection
    {
        public IList<ArbitrDebtorMonetary> debtors;
        public IList<DebtorsNonMonetary> nonMonetary;
        public IList<DebtorsPayments> payments;

    }
}
