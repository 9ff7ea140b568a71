/*
 * Holds a debtor's finances and family: monthly income and expense sums with their grounds, status
 * flags, and lists of spouses, dependents, income records and heirs. Every property has a
 * Description attribute with a Russian label, which nothing here reads. The four sum setters route
 * input through NormalizeDecimalSeparator, so commas are turned into dots as values are stored.
 * The constructor assigns through the properties, so a new instance has empty strings, false flags
 * and empty lists, with only pName left null.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Converters;
using Debtor;
using Dependents;
using Person = Converters.Person;

namespace DebtorFinance
{
    internal class DebtorData2
    {
        [Description("Количество месяцев")]
        public string months { get => _months; set => _months = value; }


        [Description("Среднемесячный доход")]
        public string incomeSum
        {
            get
            {
                return _incomeSum;
            }
            set
            {
                // Normalized on store, so the getter returns the dotted form; e.g. setting
                // "12500,75" and reading back gives "12500.75".
                _incomeSum = NormalizeDecimalSeparator(value);
            }
        }


        private string _months;

        [Description("Основание дохода")]
        public string reasonIncomesExpenses
        {
            get
            {
                return _reasonIncomesExpenses;
            }
            set
            {
                _reasonIncomesExpenses = value;
            }
        }


        [Description("Гражданин признан безработным")]
        public bool unemployed { get => _unemployed; set => _unemployed = value; }

        [Description("Затраты на лечение")]
        public string medicationSum
        {
            get
            {
                return _medicationSum;
            }
            set
            {
                _medicationSum = NormalizeDecimalSeparator(value);
            }
        }


        [Description("Основание затрат на лечение")]
        public string reasonMedicationExpenses
        {
            get
            {
                return _reasonMedicationExpenses;
            }
            set
            {
                _reasonMedicationExpenses = value;
            }
        }


        [Description("Затраты на алименты")]
        public string alimonySum
        {
            get
            {
                return _alimonySum;
            }
            set
            {
                _alimonySum = NormalizeDecimalSeparator(value);
            }
        }


        [Description("Основание затрат на алименты")]
        public string reasonAlimonyExpenses
        {
            get
            {
                return _reasonAlimonyExpenses;
            }
            set
            {
                _reasonAlimonyExpenses = value;
            }
        }


        [Description("прочие затраты")]
        public string otherSum
        {
            get
            {
                return _otherSum;
            }
            set
            {
                _otherSum = NormalizeDecimalSeparator(value);
            }
        }

        [Description("Основание затрат на алименты")]
        public string reasonOtherExpenses
        {
            get
            {
                return _reasonOtherExpenses;
            }
            set
            {
                _reasonOtherExpenses = value;
            }
        }


        [Description("Гражданин признан вдовцом/вдовой")]
        public bool widower { get => _widower; set => _widower = value; }

        [Description("Основание для статуса вдовы/ вдовца")]
        public string reasonWidower
        {
            get
            {
                return _reasonWidower;
            }
            set
            {
                _reasonWidower = value;
            }
        }


        [Description("Умерший должник")]
        public bool deceased { get => _deceased; set => _deceased = value; }

        /// <summary>
        /// The setter stores the list reference as is, so the caller's list is shared and a null
        /// list is accepted in place of the empty one from the constructor.
        /// </summary>
        [Description("Супруги")]
        public IList<Spouse> spouses
        {
            get
            {
                return _spouses;
            }
            set
            {
                _spouses = value;
            }
        }


        [Description("Иждивенцы")]
        public IList<DebtorRecord> dependents
        {
            get
            {
                return _dependents;
            }
            set
            {
                _dependents = value;
            }
        }


        [Description("Доходы должника")]
        public IList<IncomeRecord> incomes
        {
            get
            {
                return _incomes;
            }
            set
            {
                _incomes = value;
            }
        }


        [Description("Наследники должника")]
        public IList<Person> heirs
        {
            get
            {
                return _heirs;
            }
            set
            {
                _heirs = value;
            }
        }


        /// <summary>
        /// The constructor does not set this one, so it stays null until assigned.
        /// </summary>
        [Description("Название процедуры, откуда открываем свойства должника")]
        public string pName
        {
            get
            {
                return _pName;
            }
            set
            {
                _pName = value;
            }
        }

        /// <summary>
        /// Null or empty input comes back unchanged; otherwise every comma becomes a dot with no
        /// check that the result is a number, e.g. "1,234,5" becomes "1.234.5".
        /// </summary>
        private string NormalizeDecimalSeparator(string g)
        {
            if (string.IsNullOrEmpty(g))
            {
                return g;
            }

            return g.Replace(",", ".");
        }

        /// <summary>
        /// Going through the setters runs normalization on "", which returns "" unchanged, so the
        /// sums start empty rather than null.
        /// </summary>
        public DebtorData2()
        {
            this.months = "";
            this.incomeSum = "";
            this.reasonIncomesExpenses = "";
            this.unemployed = false;
            this.medicationSum = "";
            this.reasonMedicationExpenses = "";
            this.alimonySum = "";
            this.reasonAlimonyExpenses = "";
            this.otherSum = "";
            this.reasonOtherExpenses = "";
            this.widower = false;
            this.reasonWidower = "";
            this.deceased = false;
            this.spouses = new List<Spouse>();
            this.dependents = new List<DebtorRecord>();
            this.incomes = new List<IncomeRecord>();
            this.heirs = new List<Person>();
        }

        private string _incomeSum;

        private string _reasonIncomesExpenses;

        private bool _unemployed;

        private string _medicationSum;

        private string _reasonMedicationExpenses;

        private string _alimonySum;

        private string _reasonAlimonyExpenses;

        private string _otherSum;

        private string _reasonOtherExpenses;

        private bool _widower;

        private string _reasonWidower;

        private bool _deceased;

        private IList<Spouse> _spouses;

        private IList<DebtorRecord> _dependents;

        private IList<IncomeRecord> _incomes;

        private IList<Person> _heirs;

        private string _pName;
    }
}
