/*
 * Result of ArbitrTransformer: the applicant profile and the creditor and debtor sections built
 * from one DataBankrot.
 */
namespace GALRIRIX.GARTARO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization.Arbitr
{
    public class ArbitrData
    {

        public ArbitrCreditorsSection creditorsSection;
        public ArbitrDebtorsSection debtorsSection;
        public Profile applicant;
    }
}
