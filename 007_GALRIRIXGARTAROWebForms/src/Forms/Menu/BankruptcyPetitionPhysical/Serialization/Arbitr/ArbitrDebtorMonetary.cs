/*
 * Groups one debtor contact with the monetary entries that ArbitrTransformer matched to it by id.
 */
using System.Collections.Generic;

namespace GALRIRIX.GARTARO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization.Arbitr
{
    public class ArbitrDebtorMonetary
    {
        public Contact debtor;
        public IList<DebtorsMonetary> monetary;
    }
}
