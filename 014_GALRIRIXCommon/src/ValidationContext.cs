using System;
using System.Collections;
using System.Drawing;
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace GALRIRIX.Common
{
	/// <summary>
	/// Checks the values of input controls in rounds. A control that fails is painted in the bad
	/// value colour and gets the error text; it keeps its first error of the round, and Validated
	/// turns false. Disabled controls and empty values pass every check but ValidateRequired.
	/// </summary>
	public class ValidationContext
	{
		private Hashtable m_Marked = new Hashtable();
		// A control's mark outlives the context that made it (a card makes a new context for each
		// check): the control keeps its colour before the mark and one error provider, and its next
		// check, by any context, clears the mark first.
		private static readonly ConditionalWeakTable<Control, object> s_Colors = new ConditionalWeakTable<Control, object>();
		private static readonly ConditionalWeakTable<Control, ErrorProvider> s_ErrorProviders = new ConditionalWeakTable<Control, ErrorProvider>();
		private bool m_Validated = true;

		public static Color GetBadValueColor()
		{
			return Color.FromArgb(255, 200, 200);
		}

		/// <summary>
		/// True while no control failed since the last StartValidation.
		/// </summary>
		public bool Validated
		{
			get { return m_Validated; }
		}

		public void Initialize()
		{
			StartValidation();
		}

		/// <summary>
		/// Starts a new round: every control marked before gets its colour back.
		/// </summary>
		public void StartValidation()
		{
			foreach (Control control in new ArrayList(m_Marked.Keys))
				MarkValid(control);
			m_Validated = true;
		}

		public void MarkValid(Control control)
		{
			object color;
			m_Marked.Remove(control);
			if (!s_Colors.TryGetValue(control, out color))
				return;
			s_Colors.Remove(control);
			control.BackColor = (Color)color;
			s_ErrorProviders.GetValue(control, NewErrorProvider).SetError(control, "");
		}

		public void MarkError(Control control, string message)
		{
			m_Validated = false;
			if (m_Marked.ContainsKey(control))
				return;
			MarkValid(control);
			m_Marked[control] = true;
			s_Colors.Add(control, control.BackColor);
			control.BackColor = GetBadValueColor();
			s_ErrorProviders.GetValue(control, NewErrorProvider).SetError(control, message);
		}

		private static ErrorProvider NewErrorProvider(Control control)
		{
			ErrorProvider errorProvider = new ErrorProvider();
			errorProvider.BlinkStyle = ErrorBlinkStyle.NeverBlink;
			return errorProvider;
		}

		public void ValidateIf(Control control, bool isError, string message)
		{
			if (!Skip(control) && isError)
				MarkError(control, message);
		}

		/// <summary>
		/// True when the field holds a value, so that the checks of the value may follow.
		/// </summary>
		public bool ValidateRequired(Control control)
		{
			if (!Skip(control) && IsEmpty(control.Text))
				MarkError(control, "Поле должно быть заполнено");
			return !IsEmpty(control.Text);
		}

		public void ValidateDate(Control control)
		{
			if (Skip(control) || IsEmpty(control.Text))
				return;
			DateTime date;
			if (!TryParseDate(control.Text, out date))
				MarkError(control, "Введённое значение не является датой");
		}

		public void ValidateInteger(Control control)
		{
			ValidateInteger(control, int.MinValue, int.MaxValue);
		}

		public void ValidateInteger(Control control, int min, int max)
		{
			if (Skip(control) || IsEmpty(control.Text))
				return;
			long value;
			if (!long.TryParse(Compact(control.Text), NumberStyles.Integer, CultureInfo.InvariantCulture, out value))
				MarkError(control, "Введённое значение не является целым числом");
			else if (value < min || value > max)
				MarkError(control, string.Format("Значение должно быть от {0} до {1}", min, max));
		}

		public void ValidateDecimal(Control control)
		{
			ValidateDecimal(control, decimal.MinValue, decimal.MaxValue);
		}

		public void ValidateDecimal(Control control, decimal min, decimal max)
		{
			if (Skip(control) || IsEmpty(control.Text))
				return;
			decimal value;
			if (!decimal.TryParse(Compact(control.Text), NumberStyles.Number, CultureInfo.InvariantCulture, out value))
				MarkError(control, "Введённое значение не является числом");
			else if (value < min || value > max)
				MarkError(control, string.Format("Значение должно быть от {0} до {1}", min, max));
		}

		public void ValidateDouble(Control control, double min, double max)
		{
			if (Skip(control) || IsEmpty(control.Text))
				return;
			double value;
			if (!double.TryParse(Compact(control.Text), NumberStyles.Float, CultureInfo.InvariantCulture, out value))
				MarkError(control, "Введённое значение не является числом");
			else if (value < min || value > max)
				MarkError(control, string.Format("Значение должно быть от {0} до {1}", min, max));
		}

		public void ValidateCurrency(Control control)
		{
			ValidateCurrency(control, double.MinValue, double.MaxValue);
		}

		/// <summary>
		/// A sum: a number with at most two digits after the point.
		/// </summary>
		public void ValidateCurrency(Control control, double min, double max)
		{
			if (Skip(control) || IsEmpty(control.Text))
				return;
			string text = Compact(control.Text);
			double value;
			if (!Regex.IsMatch(text, @"^-?\d+(\.\d{1,2})?$")
				|| !double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out value))
				MarkError(control, "Введённое значение не является суммой");
			else if (value < min || value > max)
				MarkError(control, string.Format("Сумма должна быть от {0} до {1}", min, max));
		}

		public void ValidateRegEx(Control control, string pattern, string message)
		{
			if (Skip(control) || IsEmpty(control.Text))
				return;
			if (!Regex.IsMatch(control.Text.Trim(), pattern))
				MarkError(control, message);
		}

		public void ValidatePostIndex(Control control)
		{
			ValidateRegEx(control, @"^\d{6}$", "Почтовый индекс должен состоять из 6 цифр");
		}

		public void ValidatePassportSeries(Control control)
		{
			ValidateRegEx(control, @"^\d{2}\s?\d{2}$", "Серия паспорта должна состоять из 4 цифр");
		}

		public void ValidatePassportNumber(Control control)
		{
			ValidateRegEx(control, @"^\d{6}$", "Номер паспорта должен состоять из 6 цифр");
		}

		public void ValidateINN(Control control)
		{
			if (Skip(control) || IsEmpty(control.Text))
				return;
			if (!ValidateINN(control.Text.Trim()))
				MarkError(control, "Некорректный ИНН");
		}

		public void ValidateOGRN(Control control)
		{
			if (Skip(control) || IsEmpty(control.Text))
				return;
			if (!ValidateOGRN(control.Text.Trim()))
				MarkError(control, "Некорректный ОГРН");
		}

		/// <summary>
		/// A taxpayer number of 10 digits (organisation) or 12 digits (person) whose check digits
		/// fit.
		/// </summary>
		public static bool ValidateINN(string inn)
		{
			if (inn == null || !Regex.IsMatch(inn, @"^(\d{10}|\d{12})$"))
				return false;
			if (inn.Length == 10)
				return CheckDigit(inn, new int[] { 2, 4, 10, 3, 5, 9, 4, 6, 8 }) == inn[9] - '0';
			return CheckDigit(inn, new int[] { 7, 2, 4, 10, 3, 5, 9, 4, 6, 8 }) == inn[10] - '0'
				&& CheckDigit(inn, new int[] { 3, 7, 2, 4, 10, 3, 5, 9, 4, 6, 8 }) == inn[11] - '0';
		}

		/// <summary>
		/// A state registration number of 13 digits (organisation) or 15 digits (entrepreneur)
		/// whose last digit fits.
		/// </summary>
		public static bool ValidateOGRN(string ogrn)
		{
			if (ogrn == null || !Regex.IsMatch(ogrn, @"^(\d{13}|\d{15})$"))
				return false;
			long body = long.Parse(ogrn.Substring(0, ogrn.Length - 1));
			long check = body % (ogrn.Length == 13 ? 11 : 13) % 10;
			return check == ogrn[ogrn.Length - 1] - '0';
		}

		private static int CheckDigit(string digits, int[] weights)
		{
			int sum = 0;
			for (int i = 0; i < weights.Length; i++)
				sum += (digits[i] - '0') * weights[i];
			return sum % 11 % 10;
		}

		internal static bool TryParseDate(string text, out DateTime date)
		{
			return DateTime.TryParseExact(text.Trim(), new string[] { "dd.MM.yyyy", "d.M.yyyy", "dd.MM.yy", "d.M.yy" },
				CultureInfo.InvariantCulture, DateTimeStyles.None, out date);
		}

		private bool Skip(Control control)
		{
			if (!m_Marked.ContainsKey(control))
				MarkValid(control);
			return !control.Enabled || m_Marked.ContainsKey(control);
		}

		/// <summary>
		/// Empty also when only a mask's separators are left, e.g. "  .  .".
		/// </summary>
		private static bool IsEmpty(string text)
		{
			foreach (char c in text)
				if (char.IsLetterOrDigit(c))
					return false;
			return true;
		}

		private static string Compact(string text)
		{
			return text.Replace(" ", "").Replace("\u00A0", "").Replace(',', '.');
		}
	}
}
