namespace DebtorAddress
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using Addresses2;

    /// <summary>
    /// Income and expense amounts are kept as strings. Their setters normalise the decimal
    /// separator, so the getters always return dot-separated text.
    /// </summary>
    internal class Debtor3
    {
        private string _incomeSum;
        private string _medicationSum;
        private string _alimonySum;
        private string _otherSum;

        /// <summary>
        /// Every string starts empty rather than null and the income list starts empty. deceased
        /// keeps its default false and pName stays null.
        /// </summary>
        public Debtor3()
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
            incomes = new List<IncomeDetails>();
        }

        /// <summary>
        /// Количество месяцев
        /// </summary>
        [Description("Количество месяцев")]
        public string months { get; set; }

        /// <summary>
        /// Среднемесячный доход
        /// </summary>
        [Description("Среднемесячный доход")]
        public string incomeSum
        {
            get
            {
                return _incomeSum;
            }
            set
            {
                // The amount passes through Replace, so "1500,75" is stored as "1500.75".
                _incomeSum = Replace(value);
            }
        }

        /// <summary>
        /// Основание дохода
        /// </summary>
        [Description("Основание дохода")]
        public string reasonIncomesExpenses { get; set; }

        /// <summary>
        /// Гражданин признан безработным
        /// </summary>
        [Description("Гражданин признан безработным")]
        public bool unemployed { get; set; }

        /// <summary>
        /// Затраты на лечение
        /// </summary>
        [Description("Затраты на лечение")]
        public string medicationSum
        {
            get
            {
                return _medicationSum;
            }
            set
            {
                // Normalised the same way as incomeSum.
                _medicationSum = Replace(value);
            }
        }

        /// <summary>
        /// Основание затрат на лечение
        /// </summary>
        [Description("Основание затрат на лечение")]
        public string reasonMedicationExpenses { get; set; }

        /// <summary>
        /// Затраты на алименты
        /// </summary>
        [Description("Затраты на алименты")]
        public string alimonySum
        {
            get
            {
                return _alimonySum;
            }
            set
            {
                // Normalised the same way as incomeSum.
                _alimonySum = Replace(value);
            }
        }

        /// <summary>
        /// Основание затрат на алименты
        /// </summary>
        [Description("Основание затрат на алименты")]
        public string reasonAlimonyExpenses { get; set; }

        /// <summary>
        /// прочие затраты
        /// </summary>
        [Description("прочие затраты")]
        public string otherSum
        {
            get
            {
                return _otherSum;
            }
            set
            {
                // Normalised the same way as incomeSum.
                _otherSum = Replace(value);
            }
        }

        /// <summary>
        /// Основание затрат на алименты
        /// </summary>
        [Description("Основание затрат на алименты")]
        public string reasonOtherExpenses { get; set; }

        /// <summary>
        /// Гражданин признан вдовцом/вдовой
        /// </summary>
        [Description("Гражданин признан вдовцом/вдовой")]
        public bool widower { get; set; }

        /// <summary>
        /// Основание для статуса вдовы/ вдовца
        /// </summary>
        [Description("Основание для статуса вдовы/ вдовца")]
        public string reasonWidower { get; set; }

        /// <summary>
        /// Умерший должник
        /// </summary>
        [Description("Умерший должник")]
        public bool deceased { get; set; }
        /// <summary>
        /// Доходы должника
        /// </summary>
        [Description("Доходы должника")]
        public IList<IncomeDetails> incomes { get; set; }
        /// <summary>
        /// Название процедуры, откуда открываем свойства должника
        /// </summary>
        [Description("Название процедуры, откуда открываем свойства должника")]
        public string pName { get; set; }

        /// <summary>
        /// Replaces a comma decimal separator with a dot.
        /// </summary>
        /// <param name="inputSum">Decimal existing value</param>
        /// <returns>String with a dot</returns>
        private string Replace(string inputSum)
        {
            // Null and empty input come back unchanged. Every comma is replaced, not only the last
            // one, so "1,200,5" becomes "1.200.5". Spaces and other characters are kept.
            if (string.IsNullOrEmpty(inputSum))
                return inputSum;
            else
                return inputSum.Replace(",", ".");
        }

    }
}
