/*
 * Picks the one, few or many form of a word for a count, based on the count's last two digits.
 */
namespace GALRIRIX.Common
{
	/// <summary>
	/// Слово в форме, согласованной с числом: 1 объект, 2 объекта, 5 объектов.
	/// </summary>
	public class Russian_numeral
	{
		public static Russian_numeral objects = new Russian_numeral("объект", "объекта", "объектов");
		public static Russian_numeral sendings = new Russian_numeral("отправление", "отправления", "отправлений");

		private string m_One;
		private string m_Few;
		private string m_Many;

		public Russian_numeral(string one, string few, string many)
		{
			m_One = one;
			m_Few = few;
			m_Many = many;
		}

		public string numeral(int n)
		{
			// For example, 112 gives 12, which is many; 21 gives one; 23 gives few. Math.Abs
			// throws on int.MinValue.
			int last2 = System.Math.Abs(n) % 100;
			int last = last2 % 10;
			if (last2 >= 11 && last2 <= 14)
				return m_Many;
			if (last == 1)
				return m_One;
			if (last >= 2 && last <= 4)
				return m_Few;
			return m_Many;
		}
	}
}
