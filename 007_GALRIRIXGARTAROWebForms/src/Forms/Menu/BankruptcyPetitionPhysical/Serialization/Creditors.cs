/*
 * Creditor claims of the petition, split into monetary, payment and non-monetary lists. Each list
 * holds a plain data class with amounts and dates kept as strings.
 */
using System.Collections.Generic;

namespace GALRIRIX.GARTARO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization
{
    public class Creditors
    {
        public CreditorsData Data;
    }

    public class CreditorsData
    {
        public IList<CreditorsMonetary> Monetary;
        public IList<CreditorsPayments> Payments;
        public IList<CreditorsNonMonetary> NonMonetary;
    }

    /// <summary>
    /// ArbitrTransformer groups these under the Contact whose id equals creditor_id, and entries
    /// with no such contact are left out of the arbitration data.
    /// </summary>
    public class CreditorsMonetary
    {
        public string creditor_id;
        public string content_obligation;
        public bool business;
        public string occurrence_agreement;
        public string occurrence_date;
        public string occurrence_number;
        public string liabilities_total;
        public string liabilities_debt;
        public string fines;
        public string description;
        public string group;
    }
    /// <summary>
    /// Goes into ArbitrCreditorsSection as a whole list, with no matching of creditor_id to
    /// contacts.
    /// </summary>
    public class CreditorsPayments
    {
        public string creditor_id;
        public bool business;
        public string fines;
        public string name_tax;
        public string arrears;
        public string description;
        public string group;
    }
    /// <summary>
    /// Passed through whole, like the payments list.
    /// </summary>
    public class CreditorsNonMonetary
    {
        public string creditor_id;
        public string content_obligation;
        public bool business;
        public string occurrence_agreement;
        public string occurrence_date;
        public string occurrence_number;
        public string description;
        public string group;
    }
}
