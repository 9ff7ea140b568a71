using System;

namespace GALRIRIX.SROExpert.Client
{
	/// <summary>
	/// Работа с датами
	/// </summary>
	public class DateTimeUtil
	{
		/// <summary>
		/// Проверка на незаполненость даты
		/// </summary>
		public static bool IsMinValue(DateTime dt)
		{
			// Only the calendar date is compared, so a value on 01.01.0001 with any time of day
			// still counts as empty.
			return (dt.Year == DateTime.MinValue.Year && 
					dt.Month == DateTime.MinValue.Month &&
					dt.Day == DateTime.MinValue.Day);
		}

		/// <summary>
		/// Корректировка дат в случае незаполнения
		/// </summary>
		public static void NormalizeNullDate( ref DateTime dt )
		{
			// Resets such a value to exactly DateTime.MinValue, so later equality checks against
			// MinValue (for example in FormatDate) treat it as empty.
			if( IsMinValue( dt ) )
				dt = DateTime.MinValue;
		}
		/// <summary>
		/// Форматирование даты
		/// </summary>
		public static string FormatDate( DateTime date )
		{
			// Compares with exact equality, so a date on the MinValue day with a nonzero time
			// prints as a date unless it was normalized first.
			return date != DateTime.MinValue ? date.ToShortDateString() : string.Empty;
		}
	}
}
