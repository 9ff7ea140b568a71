/*
 * Deserializes a bankruptcy petition in the page's JSON shape into DataBankrot and runs
 * ArbitrTransformer on it to get the court-site structure. The test checks that claims are
 * regrouped by contact. One contact's monetary claims gather under a single creditor entry, tax
 * arrears stay in their own payments list, and the contact that owes money appears as the debtor.
 * The result is then serialized to check that the creditors section comes out as an object holding
 * an array.
 */
using System.Web.Script.Serialization;
using GALRIRIX.GARTARO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization;
using GALRIRIX.GARTARO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization.Arbitr;
using Xunit;

namespace WebForms.Tests
{
    public class PetitionTests
    {
        // The petition as the page hands it over: two contacts, claims of and against the first only.
        private const string PetitionJson = @"{
            ""Main"": { ""profile"": { ""last_name"": ""Иванов"", ""first_name"": ""Пётр"", ""inn"": ""770000000001"" } },
            ""Contacts"": [
                { ""id"": ""c1"", ""name"": ""ПАО Банк"", ""type"": ""jur"" },
                { ""id"": ""c2"", ""name"": ""ООО Кредит"", ""type"": ""jur"" } ],
            ""Creditors"": { ""Data"": {
                ""Monetary"": [
                    { ""creditor_id"": ""c1"", ""content_obligation"": ""Кредитный договор"", ""liabilities_total"": ""150000"" },
                    { ""creditor_id"": ""c1"", ""content_obligation"": ""Карта"", ""liabilities_total"": ""20000"" } ],
                ""Payments"": [ { ""creditor_id"": ""c2"", ""name_tax"": ""НДФЛ"", ""arrears"": ""500"" } ],
                ""NonMonetary"": [] } },
            ""Debtors"": { ""Data"": {
                ""Monetary"": [ { ""debtor_id"": ""c2"", ""content_obligation"": ""Заём"", ""liabilities_total"": ""7000"" } ],
                ""Payments"": [], ""NonMonetary"": [] } },
            ""Info"": { ""version"": ""1"" } }";

        [Fact]
        public void PetitionIsRegroupedByContactForTheCourtSite()
        {
            var petition = new JavaScriptSerializer().Deserialize<DataBankrot>(PetitionJson);

            // The transformer gets the whole petition at once and returns the regrouped data in
            // one call.
            ArbitrData data = new ArbitrTransformer(petition).GetTransformerArbitrData();

            Assert.Equal("Иванов", data.applicant.last_name);
            // Only c1 has monetary claims, so exactly one creditor entry is expected, holding both
            // of its claims. The tax arrears of c2 must not produce a creditor entry.
            var creditor = Assert.Single(data.creditorsSection.creditors);
            Assert.Equal("ПАО Банк", creditor.creditor.name);
            Assert.Equal(2, creditor.monetary.Count);
            Assert.Equal("НДФЛ", Assert.Single(data.creditorsSection.payments).name_tax);
            // c2 is the only contact in the debtors data, so it must come back as the single
            // debtor, checked by its id.
            var debtor = Assert.Single(data.debtorsSection.debtors);
            Assert.Equal("c2", debtor.debtor.id);

            string json = new JavaScriptSerializer().Serialize(data);
            // The serialized form must open creditorsSection with a creditors array that is not
            // empty.
            Assert.Contains("\"creditorsSection\":{\"creditors\":[{", json);
        }
    }
}
