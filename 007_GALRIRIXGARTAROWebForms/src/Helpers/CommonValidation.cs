/*
 * String extension methods that check the format and check digits of INN, KPP and OGRN values. For
 * a wrong length or non-digit characters they return false rather than throwing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace GALRIRIX.GARTARO.WebForms.Helpers {
	public static class CommonValidation {

		/// <summary>
		/// With ten digits, a weighted sum of the first nine, taken mod 11 and then mod 10, must
		/// equal the tenth; with twelve digits the eleventh and twelfth are checked the same way.
		/// Example: 1000000002 gives 2*1 = 2, so its last digit 2 passes, and a remainder of 10
		/// yields check digit 0.
		/// </summary>
		public static bool IsValidInn(this string innString) {
			if (innString.Length != 10 && innString.Length != 12) {
				return false;
			}
			var innList = new List<int>();
			try {
				innList.AddRange(innString.Select(t => int.Parse(t.ToString())));

				if (innString.Length == 10) {
                    int x = (2 * innList[0] + 4 * innList[1] + 10 * innList[2] + 3 * innList[3] + 5 * innList[4] + 9 * innList[5] + 4 * innList[6] + 6 * innList[7] + 8 * innList[8]) % 11 % 10;
					return innList[9] == x;
				} else { 
					var n10 = (7 * innList[0] + 2 * innList[1] + 4 * innList[2] + 10 * innList[3] + 3 * innList[4] + 5 * innList[5] + 9 * innList[6] + 4 * innList[7] + 6 * innList[8] + 8 * innList[9]) % 11 % 10;
					var n11 = (3 * innList[0] + 7 * innList[1] + 2 * innList[2] + 4 * innList[3] + 10 * innList[4] + 3 * innList[5] + 5 * innList[6] + 9 * innList[7] + 4 * innList[8] + 6 * innList[9] + 8 * innList[10]) % 11 % 10;
					return n10 == innList[10] && n11 == innList[11];
				}
			} catch (Exception) {
				return false;
			}
		}
		/// <summary>
		/// Nine characters: four digits, then two digits or capital Latin letters, then three
		/// digits.
		/// </summary>
		public static bool IsValidKpp(this string kppString) {
			// Anchored, so the whole string must match.
			return new Regex(@"\A\d{4}[\dA-Z][\dA-Z]\d{3}\z").IsMatch(kppString);
		}
		/// <summary>
		/// All digits but the last, taken mod 11 for 13 characters or mod 13 for 15 and then
		/// reduced mod 10, must equal the last digit. Dividing by 10.0 and flooring drops that last
		/// digit. Example: 1000000000000 has 100000000000 mod 11 = 10, which maps to 0 and matches
		/// its final 0.
		/// </summary>
		public static bool IsValidOgrn(this string ogrnString) {
			if (ogrnString.Length != 13 && ogrnString.Length != 15) {
				return false;
			}
			try {
				var ognrn = long.Parse(ogrnString);
				if (ogrnString.Length == 13) { 
					var n13 = (int) Math.Floor((ognrn/10.0)%11);
					var n13_2 = n13 == 10 ? 0 : n13; 
					return int.Parse(ogrnString.Substring(12, 1)) == n13_2;
				}	
				var n15 = (int) Math.Floor((ognrn/10.0)%13);
				var n15_2 = n15%10;
				return int.Parse(ogrnString.Substring(14, 1)) == n15_2;
			} catch (Exception) {
				return false;
			}
		}
	}
}
