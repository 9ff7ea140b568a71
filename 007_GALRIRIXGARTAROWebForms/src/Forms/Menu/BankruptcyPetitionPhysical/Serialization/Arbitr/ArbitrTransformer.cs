/*
 * Reshapes one DataBankrot into ArbitrData by grouping the monetary claims of creditors and
 * debtors under the contacts they refer to. GetTransformerArbitrData takes the applicant profile,
 * then fills the creditor section and then the debtor section. Both sections walk the same
 * Contacts list. Non-monetary and payment lists are not regrouped: the result points at the
 * source's own lists and profile.
 */
using System.Collections.Generic;
using System.Linq;
using Profile = GALRIRIX.GARTARO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization.Profile;
using GALRIRIX.GARTARO.WebForms.Forms.Menu.BankruptcyPetitionPhysical;


namespace GALRIRIX.GARTARO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization.Arbitr
{
    public class ArbitrTransformer
    {
        private readonly DataBankrot bankrotContent;

        public ArbitrTransformer (DataBankrot bankrotContent)
        {
            this.bankrotContent = bankrotContent;
        }







        /// <summary>
        /// Each call builds a new ArbitrData, but only the group lists are new objects, so edits to
        /// the profile or the passed-through lists also show in the source.
        /// </summary>
        public ArbitrData GetTransformerArbitrData()
        {
            var trancformedData = new ArbitrData();
            trancformedData.applicant = bankrotContent.Main.profile;

            TransformCreditors(bankrotContent, trancformedData);
            Transform(bankrotContent, trancformedData);

            return trancformedData;
        }

        /// <summary>
        /// Contacts keep their input order and appear only when at least one entry's creditor_id
        /// equals their id as an exact string. Example: contacts with ids 1 and 2, and entries with
        /// creditor_id 1, 1 and 3, give one group for contact 1 holding two entries. Contact 2 is
        /// left out, and the entry with 3 appears nowhere. Contacts and Creditors.Data.Monetary
        /// must not be null.
        /// </summary>
        private void TransformCreditors(DataBankrot bankrotContent, ArbitrData transformedData)
        {
            transformedData.creditorsSection = new ArbitrCreditorsSection
            {
                 creditors = new List<ArbitrCreditorMonetary>(),
                 nonMonetary = bankrotContent.Creditors.Data.NonMonetary,
                 payments =bankrotContent.Creditors.Data.Payments
            };



            foreach (var contact in bankrotContent.Contacts)
            {
                var creditor = new ArbitrCreditorMonetary
                {
                    monetary = bankrotContent.Creditors.Data.Monetary.Where(m => m.creditor_id == contact.id).ToList(),
                    creditor = contact
                };

                if(creditor.monetary.Count>0)
                    transformedData.creditorsSection.creditors.Add(creditor);

                
            }
        }

        private void Transform(DataBankrot bankrotContent, ArbitrData transformedData)
        {
            
            transformedData.debtorsSection = new ArbitrDebtorsSection
            {
                debtors = new List<ArbitrDebtorMonetary>(),
                nonMonetary = bankrotContent.Debtors.Data.NonMonetary,
                payments = bankrotContent.Debtors.Data.Payments
            };

            // Same grouping as for creditors, but matching on debtor_id against the same Contacts,
            // so one contact may appear in both sections.
            foreach (var contact in bankrotContent.Contacts)
            {   
                var debtor = new ArbitrDebtorMonetary
                {
                    
                    monetary = bankrotContent.Debtors.Data.Monetary.Where(m => m.debtor_id == contact.id).ToList(),
                    debtor = contact
                };

                if(debtor.monetary.Count>0)
                    transformedData.debtorsSection.debtors.Add(debtor);

                
            }
        }
    }

}
