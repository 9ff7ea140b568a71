/*
 * Holds a custom parameter as a name, a title and an untyped value, and derives two forms from
 * them: a title reduced to word characters, with underscores for spaces, and the upper-cased third
 * dot-separated segment of the name.
 */
using System;
using System.Text.RegularExpressions;

namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// Описывает пользовательский параметр
	/// </summary>
	public class CustomParam
	{
		private string _parameter;
		private object _value;
		private string _title;

		/// <summary>
		/// Возвращает или задает имя параметра
		/// </summary>
		public string Parameter
		{
			get { return _parameter; }
			set { _parameter = value; }
		}

		/// <summary>
		/// Возвращает или задает значение параметра
		/// </summary>
		public object Value
		{
			get { return _value; }
			set { _value = value; }
		}

		/// <summary>
		/// Возвращает или задает заголовок параметра
		/// </summary>
		public string Title
		{
			get { return _title; }
			set { _title = value; } 
		}

		public string TitleNormalize
		{
			get
			{
				// Example: " Total sum, rub " trims to "Total sum, rub", spaces become underscores
				// giving "Total_sum,_rub", and removing non-word characters leaves
				// "Total_sum_rub".
				return Regex.Replace(Title.Trim().Replace(" ", "_"), @"\W", "");
			}

		}

		public string ParemeterShort
		{
			get
			{
				return GetParameterShort();
			}
		}

		public CustomParam(string parameter, string title)
		{
			Title = title;
			Parameter = parameter;
		}


		public override int GetHashCode()
		{
			return base.GetHashCode();
		}

		public override bool Equals(object obj)
		{
			if (obj == null)
				return false;

			// Two parameters are equal when their names match; title and value play no part.
			return this.Parameter == ((CustomParam)obj).Parameter;
		}

		private string GetParameterShort()
		{
			if (string.IsNullOrEmpty(Parameter))
				return Parameter;

			var pArr = Parameter.Split(new[] { '.' });
			// Example: "A.B.cell" gives "CELL"; a name with fewer than three segments gives an
			// empty string, while a null or empty name is returned unchanged.
			return pArr.Length >= 3 ? pArr[2].ToUpper() : string.Empty;
		}
	}
}
