/*
 * Holds a debtor's income, expense and family figures as a flat, settable object, with lists of
 * dependents, incomes and heirs that start empty. Each money field is a string whose setter runs
 * NormalizeDecimalSeparator, so a comma written by a caller is stored as a dot, and reads return
 * the stored text as is. Each member carries a Russian caption in a Description attribute, which
 * code can read through System.ComponentModel.
 */
using System.Collections.Generic;
using Addresses2;
using Addresses3;
using Dependents;

namespace Statements
{
    class DebtStatement
    {
        [System.ComponentModel.Description("Количество месяцев")]
        public string months { get; set; } = "";
        /// <summary>
        /// Backing field that starts as "" and changes only through the normalizing setter below,
        /// as do the other sum fields.
        /// </summary>
        string _incomeSum = "";
        [System.ComponentModel.Description("Среднемесячный доход")]
        public string incomeSum
        {
            get
            {
                return _incomeSum;
            }
            // Assigning null stores null, since the normalizer returns null or empty input
            // unchanged.
            set { _incomeSum = NormalizeDecimalSeparator(value); }
        }
        [System.ComponentModel.Description("Основание дохода")]
        public string reasonIncomesExpenses { get; set; } = "";
        [System.ComponentModel.Description("Гражданин признан безработным")]
        public bool unemployed { get; set; } = false;
        string _medicationSum = "";
        [System.ComponentModel.Description("Затраты на лечение")]
        public string medicationSum
        {
            get
            {
                return _medicationSum;
            }
            set { _medicationSum = NormalizeDecimalSeparator(value); }
        }
        [System.ComponentModel.Description("Основание затрат на лечение")]
        public string reasonMedicationExpenses { get; set; } = "";
        string _alimonySum = "";
        [System.ComponentModel.Description("Затраты на алименты")]
        public string alimonySum {
            get
            {
                return _alimonySum;
            }
            set { _alimonySum = NormalizeDecimalSeparator(value); }
        }
        [System.ComponentModel.Description("Основание затрат на алименты")]
        public string reasonAlimonyExpenses { get; set; } = "";
        string _otherSum = "";
        [System.ComponentModel.Description("прочие затраты")]
        public string otherSum {
            get
            {
                return _otherSum;
            }
            set { _otherSum = NormalizeDecimalSeparator(value); }
        }
        [System.ComponentModel.Description("Основание затрат на алименты")]
        public string reasonOtherExpenses { get; set; } = "";
        [System.ComponentModel.Description("Гражданин признан вдовцом/вдовой")]
        public bool widower { get; set; } = false;
        [System.ComponentModel.Description("Основание для статуса вдовы/ вдовца")]
        public string reasonWidower { get; set; } = "";
        [System.ComponentModel.Description("Умерший должник")]
        public bool deceased { get; set; }
        [System.ComponentModel.Description("Иждивенцы")]
        public IList<Dependent> dependents { get; set; } = new List<Dependent>();
        [System.ComponentModel.Description("Доходы должника")]
        public IList<IncomeDetails> incomes { get; set; } = new List<IncomeDetails>();
        [System.ComponentModel.Description("Наследники должника")]
        public IList<HeirRecord> heirs { get; set; } = new List<HeirRecord>();
        /// <summary>
        /// Unlike the other strings, pName has no initializer and starts as null.
        /// </summary>
        [System.ComponentModel.Description("Название процедуры, откуда открываем свойства должника")]
        public string pName { get; set; }

        /// <summary>
        /// Replaces every comma, not just one, so "1234,56" becomes "1234.56". No number parsing or
        /// checking happens here.
        /// </summary>
        private string NormalizeDecimalSeparator(string incomingData)
        {
            // Null and "" return early, which keeps Replace from being called on null.
            if (string.IsNullOrEmpty(incomingData)) return incomingData;
            else 
                return incomingData.Replace(",", ".");
        }
    }
}
