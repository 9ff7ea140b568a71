/*
 * Adapter handed to Arbitr.StatementPhysicalBankruptcy. AddData serializes the applicant, creditor
 * and debtor sections of the prepared ArbitrData to JSON and stores them in the ParamsVault
 * singleton under the keys person, creditors and debtors.
 */
using System.Web.Script.Serialization;
using GALRIRIX.GARTARO.Interop;
using GALRIRIX.GARTARO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization.Arbitr;
using GALRIRIX.WBI.Base;

namespace GALRIRIX.GARTARO.WebForms.Forms.Menu.BankruptcyPetitionPhysical
{
    public class FillArbitr : IArbitrActions
    {
        private readonly ArbitrData _arbitrData;

        public FillArbitr(ArbitrData arbitrData)
        {
            _arbitrData = arbitrData;
        }

        public void AddData()
        {
            var serializer = new JavaScriptSerializer();
            ParamsVault.Instance.AddData("person", serializer.Serialize(_arbitrData.applicant));
            ParamsVault.Instance.AddData("creditors", serializer.Serialize(_arbitrData.creditorsSection));
            ParamsVault.Instance.AddData("debtors", serializer.Serialize(_arbitrData.debtorsSection));
        }
    }
}
