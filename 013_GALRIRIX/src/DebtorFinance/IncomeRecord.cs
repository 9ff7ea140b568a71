/*
 * Holds one income entry: the payer, a total amount, an average kept as text, a month range within
 * a year, and where the figures came from. Fields start at 0 or null, and nothing here checks the
 * month range or ties the total to the average.
 */
namespace DebtorFinance
{
    internal class IncomeRecord
    {
        public string JobOwner
        {
            get => jobOwner;
            set => jobOwner = value;
        }

        public double IncomeAll
        {
            get => incomeAll;
            set => incomeAll = value;
        }

        /// <summary>
        /// Text, while IncomeAll is a double; neither is computed from the other here, so a caller
        /// must keep them consistent.
        /// </summary>
        public string AverageIncome
        {
            get => averageIncome;
            set => averageIncome = value;
        }

        /// <summary>
        /// StartMonth and EndMonth are stored as given, with no check that they fall in 1 to 12 or
        /// that start is not after end.
        /// </summary>
        public int StartMonth
        {
            get => startMonth;
            set => startMonth = value;
        }

        public int EndMonth
        {
            get => endMonth;
            set => endMonth = value;
        }

        public int Year
        {
            get => year;
            set => year = value;
        }

        public string InfoSource
        {
            get => infoSource;
            set => infoSource = value;
        }

        public string IncomeSource
        {
            get => incomeSource;
            set => incomeSource = value;
        }

        private string jobOwner;

        private double incomeAll;

        private string averageIncome;

        private int startMonth;

        private int endMonth;

        private int year;

        private string infoSource;

        private string incomeSource;
    }
}
