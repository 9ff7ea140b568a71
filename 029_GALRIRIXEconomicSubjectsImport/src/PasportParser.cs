using System.Text.RegularExpressions;

namespace GALRIRIX.Economic.Subjects.Import
{
	public class PasportParser
	{
		/// <summary>
		/// Returns the first four digits anywhere, allowing a space between the two digit pairs,
		/// so without a separate series it takes the start of the number.
		/// </summary>
		public static Match Series(string txt)
		{
			return Parse(txt, @"(\d{2}\s?\d{2})");
		}

		public static Match Number(string txt)
		{
			// Returns the first six-digit run in the text.
			return Parse(txt, @"(\d{6})");
		}

		public static Match WhoIssued(string txt)
		{
			// Matches regardless of case, from "выдан" to the end of that line.
			return Parse(txt, "(выдан.*)", RegexOptions.IgnoreCase);
		}

		static Match Parse(string txt, string pattern)
		{
			return Regex.Match(txt, pattern);
		}

		static Match Parse(string txt, string pattern, RegexOptions options)
		{
			return Regex.Match(txt, pattern, options);
		}
	}
}
