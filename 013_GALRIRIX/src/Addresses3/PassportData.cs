/*
 * Holds identity-document data mapped to JSON keys and renders the issue details as one
 * Russian-language line. String fields start as empty strings, so a fresh instance prints as an
 * empty string.
 */
using System;

using Newtonsoft.Json;

namespace Addresses3
{
	internal class PassportData
	{
		[JsonProperty("serial")]
		public string Serial
		{
			get
			{
				return serial;
			}
			set
			{
				serial = value;
			}
		}

		[JsonProperty("number")]
		public string Number
		{
			get
			{
				return number;
			}
			set
			{
				number = value;
			}
		}

		[JsonProperty("givenCode")]
		public string GivenCode
		{
			get
			{
				return givenCode;
			}
			set
			{
				givenCode = value;
			}
		}

		[JsonProperty("givenBy")]
		public string GivenBy
		{
			get
			{
				return givenBy;
			}
			set
			{
				givenBy = value;
			}
		}

		[JsonProperty("givenDate"), JsonConverter(typeof(Addresses.NullableDateConverter))]
		public DateTime? GivenDate
		{
			get
			{
				return givenDate;
			}
			set
			{
				givenDate = value;
			}
		}

		[JsonProperty("birthDate"), JsonConverter(typeof(Addresses.NullableDateConverter))]
		public DateTime? BirthDate
		{
			get
			{
				return birthDate;
			}
			set
			{
				birthDate = value;
			}
		}

		[JsonProperty("birthPlace")]
		public string BirthPlace
		{
			get
			{
				return birthPlace;
			}
			set
			{
				birthPlace = value;
			}
		}

		/// <summary>
		/// Builds the line in a fixed order: serial, number, issuer with date, then unit code. Each
		/// part is skipped when empty, and commas go only between parts that exist. BirthDate and
		/// BirthPlace are never printed.
		/// </summary>
		public override string ToString()
		{
			string result = string.Empty;
			// ToShortDateString follows the current culture, so the date text varies by locale.
			string value = GivenDate.HasValue ? GivenDate.Value.ToShortDateString() : string.Empty;

			if (!string.IsNullOrEmpty(Serial))
				result = "серия " + Serial;

			if (!string.IsNullOrEmpty(Number))
			{
				if (!string.IsNullOrEmpty(result))
					result += ", ";
				result = result + "номер " + Number;
			}

			// One comma goes before the issuer/date group, and only when text precedes it: Serial
			// "45 01", GivenBy "X" and a date give "серия 45 01, выдан X <date>"; with GivenBy
			// empty the result is "серия 45 01, <date>".
			if ((!string.IsNullOrEmpty(GivenBy) || !string.IsNullOrEmpty(value)) && !string.IsNullOrEmpty(result))
				result += ", ";

			if (!string.IsNullOrEmpty(GivenBy))
				result = result + "выдан " + GivenBy;

			if (!string.IsNullOrEmpty(value))
			{
				if (!string.IsNullOrEmpty(GivenBy))
					result += " ";
				result += value;
			}

			if (!string.IsNullOrEmpty(GivenCode))
			{
				if (!string.IsNullOrEmpty(result))
					result += ", ";
				result = result + "код подразделения " + GivenCode;
			}

			return result;
		}

		private string serial = string.Empty;

		private string number = string.Empty;

		private string givenCode = string.Empty;

		private string givenBy = string.Empty;

		private DateTime? givenDate;

		private DateTime? birthDate;

		private string birthPlace = string.Empty;
	}
}
