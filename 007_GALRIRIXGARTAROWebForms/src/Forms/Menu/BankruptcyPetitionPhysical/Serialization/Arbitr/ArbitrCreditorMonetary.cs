/*
 * Groups one creditor contact with the monetary entries that ArbitrTransformer matched to it by
 * id.
 */
using System.Collections.Generic;

namespace GALRIRIX.GARTARO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization.Arbitr
{
    public class ArbitrCreditorMonetary
    {
        public Contact creditor;
        public IList<CreditorsMonetary> monetary;

    }
}
