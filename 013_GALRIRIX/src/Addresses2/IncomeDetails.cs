/*
 * Plain mutable holder for one income record: who paid, the total, an average kept as text, the
 * month span and year it covers, and where the figures came from.
 */
namespace Addresses2
{
	internal class IncomeDetails
	{
		public string JobOwner
		{
			get
			{
				return jobOwner;
			}
			set
			{
				jobOwner = value;
			}
		}

		public double IncomeAll
		{
			get
			{
				return incomeAll;
			}
			set
			{
				incomeAll = value;
			}
		}

		/// <summary>
		/// AverageIncome is text, unlike the double IncomeAll, so nothing here derives one from the
		/// other.
		/// </summary>
		public string AverageIncome
		{
			get
			{
				return averageIncome;
			}
			set
			{
				averageIncome = value;
			}
		}

		/// <summary>
		/// StartMonth, EndMonth and Year are stored as given, with no range check and no ordering
		/// enforced between start and end.
		/// </summary>
		public int StartMonth
		{
			get
			{
				return startMonth;
			}
			set
			{
				startMonth = value;
			}
		}

		public int EndMonth
		{
			get
			{
				return endMonth;
			}
			set
			{
				endMonth = value;
			}
		}

		public int Year
		{
			get
			{
				return year;
			}
			set
			{
				year = value;
			}
		}

		public string InfoSource
		{
			get
			{
				return infoSource;
			}
			set
			{
				infoSource = value;
			}
		}

		public string IncomeSource
		{
			get
			{
				return incomeSource;
			}
			set
			{
				incomeSource = value;
			}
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
