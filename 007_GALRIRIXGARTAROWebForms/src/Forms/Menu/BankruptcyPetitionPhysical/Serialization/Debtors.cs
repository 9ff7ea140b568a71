/*
 * Debtor-side claims of the petition, in monetary, payment and non-monetary lists; amounts,
 * percents and dates are kept as strings.
 */
using System.Collections.Generic;

namespace GALRIRIX.GARTARO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization
{
    public class Debtors
    {
        public DebtorsData Data;
    }

    public class DebtorsData
    {
        public IList<DebtorsMonetary> Monetary;
        public IList<DebtorsPayments> Payments;
        public IList<DebtorsNonMonetary> NonMonetary;
    }

    /// <summary>
    /// ArbitrTransformer groups these under the Contact whose id equals debtor_id, and entries with
    /// no such contact are left out of the arbitration data.
    /// </summary>
    public class DebtorsMonetary
    {
        public string debtor_id;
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
    /// Unlike the monetary entries, this list goes to ArbitrDebtorsSection whole, with no matching
    /// of debtor_id to contacts.
    /// </summary>
    public class DebtorsPayments
    {
        public string debtor_id;
        public bool business;
        public string name;
        public string description;
        public string credited_total;
        public string credited_percents;
        public string group;
    }
    /// <summary>
    /// Passed through whole as well.
    /// </summary>
    public class DebtorsNonMonetary
    {
        public string debtor_id;
        public string content_obligation;
        public bool business;
        public string occurrence_agreement;
        public string occurrence_date;
        public string occurrence_number;
        public string description;
        public string group;
    }
}
