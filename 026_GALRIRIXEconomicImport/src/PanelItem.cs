/*
 * Base control for editing panels, with parse and display helpers for subclasses; here CurrentType
 * returns null and DataLoad and DataSave do nothing. The parse helpers use TryParse and do not
 * throw: a failed parse yields 0 or DateTime.MinValue, or null from the OrNull variants. GetText
 * turns null and DateTime.MinValue back into empty text.
 */
using System;
using System.Windows.Forms;

namespace GALRIRIX.Economic.Import
{
	public class PanelItem : UserControl
	{
		#region Методы и свойства

		public virtual Type CurrentType
		{
			get
			{
				return null;
			}
		}

		public virtual void DataSave(IEconomicItem item)
		{
		}

		public virtual void DataLoad(IEconomicItem item)
		{
		}

		protected double ParseDouble(string text)
		{
			double result;
			double.TryParse(text, out result);
			return result;
		}

		protected double? ParseDoubleOrNull(string text)
		{
			double result;
			if (double.TryParse(text, out result))
				return result;
			return null;
		}

		protected int ParseInt(string text)
		{
			int result;
			int.TryParse(text, out result);
			return result;
		}

		protected int? ParseIntOrNull(string text)
		{
			int result;
			if (int.TryParse(text, out result))
				return result;
			return null;
		}

		protected DateTime ParseDate(string text)
		{
			DateTime result;
			DateTime.TryParse(text, out result);
			return result;
		}

		protected DateTime? ParseDateOrNull(string text)
		{
			DateTime result;
			if (DateTime.TryParse(text, out result))
				return result;
			return null;
		}

		protected string GetText(object value)
		{
			if (value != null)
				return value.ToString();
			return string.Empty;
		}

		protected string GetText(DateTime date)
		{
			// Only a date whose day is DateTime.MinValue yields empty text; any time of day is
			// dropped before formatting.
			return date.Date > DateTime.MinValue
				? date.Date.ToShortDateString()
				: string.Empty;
		}

		protected string GetText(DateTime? date)
		{
			return date.HasValue
				? GetText(date.Value)
				: string.Empty;
		}
		#endregion
	}
}
