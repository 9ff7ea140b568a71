/*
 * Finds address parts in free text with regular expressions: street line, settlement, region and
 * postal code. Each public method passes its own pattern to the shared Parse helper and returns
 * only the first match. Callers test Match.Success, since text with no fitting part gives an
 * unsuccessful match rather than null. Letter case is handled inside character classes, not by
 * regex options.
 */
using System.Text.RegularExpressions;

namespace GALRIRIX.Economic.Subjects.Import
{
	public class AddressParser
	{
		/// <summary>
		/// The pattern takes a street-type abbreviation before the street name or a type word after
		/// it, or a post-box marker. It then optionally takes a house marker and number, a building
		/// part, a structure part and a flat or office suffix.
		/// </summary>
		public static Match AddressLine(string txt)
		{
			string pattern =
				"\\,?\\s*((([уУ][лЛ][\\. ]|[пП][рР]-[тТ][\\. ]|[пП][еЕ][рР]-[кК][\\. ]?|[пП][рР][\\. ]|[пП][рР][оО][сС][пП][еЕ][кК][тТ]|[шШ][\\. ]|[мМ][кК][рР][\\. ]|[пП][еЕ][рР][\\. ]|[бБ]-[рР]|[нН][аА][бБ][\\. ]|[Нн][аА][бБ][еЕ][рР][еЕ][жЖ][нН][аА][яЯ]|[вВ][уУ][лЛ][\\. ]|[пП][лЛ][\\. ]|[пП][лЛ][оО][щЩ][аА][\\. ]?|[мМ][аА][йЙ][дД][\\. ]?|[бБ][уУ][лЛ][\\. ]|[бБ]-[рР]|[пП][рР][оО][сС][пП][\\. ]?|[Нн][аА][бБ][еЕ][рР][еЕ][жЖ][нН][аА]|[пП][аА][рР][кК][\\.]?)\\s?[\\w\\s\\.\\-\\d\\/]+)|([\\w\\s\\.\\-\\d\\/]+\\s([пП][еЕ][рР][еЕ][уУ][лЛ][оО][кК]|[шШ][\\. ]|[шШ][оО][сС][сС][еЕ]|[пП][рР][оО][сС][пП][\\. ]|[пП][рР]-[тТ][\\. ]?|[пП][рР][оО][еЕ][зЗ][дД]|[пП][рР][\\. ]|[мМ][кК][рР][\\. ]|[нН][аА][бБ][\\. ]|[пП][рР][оО][вВ][\\. ]|[пП][рР][оО][вВ][уУ][лЛ][оО][кК]|[пП][рР][оО][сС][пП][еЕ][кК][тТ]|[пП][лЛ][\\. ]|[пП][лЛ][оО][щЩ][аА][\\. ]?|[мМ][аА][йЙ][дД][\\. ]?|[уУ][зЗ][вВ][iI][зЗ]|[сС][пП][уУ][сС][кК]|[Нн][аА][бБ][еЕ][рР][еЕ][жЖ][нН][аА]|[шШ][оО][сС][еЕ]|[пП][рР][оО][їЇ][зЗ][дД]|[дД][оО][рР][оО][гГ][аА]|[пП][аА][рР][кК]|[аА][лЛ][еЕ][яЯ]|[тТ][уУ][пП][иИ][кК])|([аА]\\/[яЯ])))\\,?\\s?([дД][\\.]|[дД][оО][мМ]|[бБ][уУ][дД][\\.]|[бБ][уУ][дД][иИ][нН][оО][кК])?[\\s]?[№]?[\\s]?[\\d\\/абвАБВ\\-]*\\,?\\s?(\\,?\\s?((корп|кор)\\.\\s?)?[\\d\\/абвАБВ\\-]*\\,?\\s?)?(\\,?\\s?(стр\\.\\s?)?[\\d\\/абвАБВ\\-]*\\,?\\s?)?((кв\\.|оф\\.|ком\\.|каб\\.|офис|к\\.|а\\/я)\\s?)?[\\d\\w\\s\\-\"\"]*";
			
			return Parse(txt, pattern);
		}

		/// <summary>
		/// Matches a settlement-type abbreviation followed by a name, or a name followed by a type
		/// suffix.
		/// </summary>
		public static Match City(string txt)
		{
			string pattern =
				@"(([гГ][\. ]|[пП][\. ]|[пП][оО][сС][\. ]|[сС][\. ]|[мМ][\. ]|[сС][мМ][тТ][\. ]|[сС][тТ][\.]|[оО][сС][тТ][рР][\.])\s*[\w \.\-\d]+)|([\w \.\-\d]+\s)([сС][мМ][тТ][\. ]|[оО][сС][тТ][рР][\.])\,*";
			return Parse(txt, pattern);
		}


		public static Match Province(string txt)
		{
			string pattern =
				@"\,?\s*РБ|РТ|ЧР|РМЭ|УР|ХМАО|РС ?\(Я\)|ЧАО|ЕАО|РД|КБР|МО|РА|АР [кК][рР][иИ][мМ]|([\w \-]+ ([оО][бБ][лЛ]\.|област[ьи]|кра[яй]))|([\w \)\(\-]*[рР]еспублика[\w \)\(\-]*)|([\w \)\(\-]*[рР]еспублiка[\w \)\(\-]*)|(\w+ (р-н|района?))";

			return Parse(txt, pattern);
		}

		/// <summary>
		/// The match is unanchored and greedy, so in "1234567" it returns "123456", and a house
		/// number of five digits also matches.
		/// </summary>
		public static Match ZipCode(string txt)
		{
			return Parse(txt, @"(\d{5,6})");
		}

		/// <summary>
		/// Regex.Match scans from the start of the text and stops at the first match.
		/// </summary>
		static Match Parse(string txt, string pattern)
		{
			return Regex.Match(txt, pattern);
		}
	}
}
