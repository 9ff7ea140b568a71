/*
 * Collects a debtor's financial picture: income and expense sums with their grounds, status flags,
 * dependents, income records and heirs. Every assignment to a money field, including the
 * constructor's, turns commas into dots, so later parsing sees one decimal separator. The
 * constructor gives every string an empty value and every list an empty instance, while deceased
 * stays false and pName stays null.
 */
using System.ComponentModel;
using System;
using System.Collections.Generic;
using DebtorFinance;

namespace Dependents
{
    internal class FinancialInfo
    {
        /// <summary>
        /// Backing fields for the sum properties. They are written only through their setters,
        /// which normalize the separator.
        /// </summary>
        private string _incomeSum;
        private string _medicationSum;
        private string _alimonySum;
        private string _otherSum;

        public FinancialInfo()
        {
            months = "";
            incomeSum = "";
            reasonIncomesExpenses = "";
            unemployed = false;
            medicationSum = "";
            reasonMedicationExpenses = "";
            alimonySum = "";
            reasonAlimonyExpenses = "";
            otherSum = "";
            reasonOtherExpenses = "";
            widower = false;
            reasonWidower = "";
            dependents = new List<Debtor.Dependent>();
            incomes = new List<IncomeRecord>();
            heirs = new List<Converters.Person>();
        }

        /// <summary>
        /// Stored as text rather than a number, and not normalized like the sums.
        /// </summary>
        [Description("Количество месяцев")]
        public string months { get; set; }

        /// <summary>
        /// Assigning "15000,50" stores "15000.50", while null and "" are kept as given.
        /// </summary>
        [Description("Среднемесячный доход")]
        public string incomeSum { get { return _incomeSum; } 
                                  set { _incomeSum = NormalizeDecimalSeparator(value); } }

        [Description("Основание дохода")]
        public string reasonIncomesExpenses { get; set; }

        [Description("Гражданин признан безработным")]
        public bool unemployed { get; set; }

        [Description("Затраты на лечение")]
        public string medicationSum { get { return _medicationSum;}
                                      set { _medicationSum = NormalizeDecimalSeparator(value); } }

        [Description("Основание затрат на лечение")]
        public string reasonMedicationExpenses { get; set; }

        [Description("Затраты на алименты")]
        public string alimonySum { get { return _alimonySum; } 
                                   set { _alimonySum = NormalizeDecimalSeparator(value); } }

        [Description("Основание затрат на алименты")]
        public string reasonAlimonyExpenses { get; set; }
        
        [Description("прочие затраты")]
        public string otherSum { get { return _otherSum; } 
                                 set { _otherSum = NormalizeDecimalSeparator(value); } }

        [Description("Основание затрат на алименты")]
        public string reasonOtherExpenses { get; set; }

        [Description("Гражданин признан вдовцом/вдовой")]
        public bool widower { get; set; }

        [Description("Основание для статуса вдовы/ вдовца")]
        public string reasonWidower { get; set; }

        [Description("Умерший должник")]
        public bool deceased { get; set; }
        
        /// <summary>
        /// Holds Debtor.Dependent, whose own constructor sets defaults, so each new dependent
        /// starts as a child flagged as dependent.
        /// </summary>
        [Description("Иждивенцы")]
        public IList<Debtor.Dependent> dependents { get; set; }

        [Description("Доходы должника")]
        public IList<IncomeRecord> incomes { get; set; }

        [Description("Наследники должника")]
        public IList<Converters.Person> heirs { get; set; }

        [Description("Название процедуры, откуда открываем свойства должника")]
        public string pName { get; set; }

        /// <summary>
        /// Replaces every comma and touches nothing else, so spaces or other separators stay. No
        /// number is parsed or checked.
        /// </summary>
        private string NormalizeDecimalSeparator(string value)
        {
            // Null or empty input is returned as is, which avoids calling Replace on null.
            if (string.IsNullOrEmpty(value)) return value;
            else return value.Replace(",", ".");
        }
    }
}
