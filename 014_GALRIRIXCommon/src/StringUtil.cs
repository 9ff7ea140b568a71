using System;
using System.Globalization;

namespace GALRIRIX.Common
{
	/// <summary>
	/// Dates as dd.MM.yyyy and sums with two decimals, read and written the same way.
	/// </summary>
	public class StringUtil
	{
		private StringUtil()
		{
		}

		public static string FormatDate(DateTime date)
		{
			return date.ToString("dd.MM.yyyy", CultureInfo.InvariantCulture);
		}

		/// <summary>
		/// The date in words, as the documents write it: "5 марта 2024 г.".
		/// </summary>
		public static string FormatDateLong(DateTime date)
		{
			return date.ToString("d MMMM yyyy г.", new CultureInfo("ru-RU"));
		}

		/// <summary>
		/// Empty or unreadable text gives DateTime.MinValue.
		/// </summary>
		public static DateTime ParseDate(string text)
		{
			DateTime date;
			return text != null && ValidationContext.TryParseDate(text, out date) ? date : DateTime.MinValue;
		}

		/// <summary>
		/// With throwOnError an unreadable, non-empty text throws FormatException.
		/// </summary>
		public static DateTime ParseDate(string text, bool throwOnError)
		{
			DateTime date = ParseDate(text);
			if (throwOnError && date == DateTime.MinValue && text != null && text.Trim().Length > 0)
				throw new FormatException("Неверная дата: " + text);
			return date;
		}

		public static bool IsDate(string text)
		{
			DateTime date;
			return text != null && ValidationContext.TryParseDate(text, out date);
		}

		public static string FormatCurrency(double value)
		{
			return value.ToString("0.00", CultureInfo.InvariantCulture);
		}

		public static string FormatCurrency(decimal value)
		{
			return value.ToString("0.00", CultureInfo.InvariantCulture);
		}

		public static bool IsCurrency(string text)
		{
			decimal value;
			return text != null && decimal.TryParse(text.Replace(" ", "").Replace(',', '.'), NumberStyles.Number, CultureInfo.InvariantCulture, out value);
		}

		/// <summary>
		/// Spaces are dropped and a comma reads as the decimal point; unreadable text gives 0.
		/// </summary>
		public static decimal ParseCurrency(string text)
		{
			decimal value;
			return text != null && decimal.TryParse(text.Replace(" ", "").Replace(',', '.'), NumberStyles.Number, CultureInfo.InvariantCulture, out value) ? value : 0m;
		}

		public static string FormatInt(int value)
		{
			return value.ToString(CultureInfo.InvariantCulture);
		}

		public static bool IsNumeric(string text)
		{
			int value;
			return text != null && int.TryParse(text.Trim(), out value);
		}

		/// <summary>
		/// Unreadable text gives 0.
		/// </summary>
		public static int ParseInt(string text)
		{
			int value;
			return text != null && int.TryParse(text.Trim(), out value) ? value : 0;
		}

		public static long CastStrToLong(string text)
		{
			long value;
			return text != null && long.TryParse(text.Trim(), out value) ? value : 0;
		}
	}
}
