/*
 * Describes one civil-status certificate for JSON exchange through Newtonsoft attributes, and
 * turns a certificate kind into its Russian display title. Serialized data matches the JSON keys
 * in the attributes, not the property names, so renaming a property is harmless but changing a key
 * string is not.
 */
using System;

using Newtonsoft.Json;

namespace Addresses
{
	internal class Certificate
	{
		[JsonProperty("name")]
		public string Name
		{
			get
			{
				return name;
			}
			set
			{
				name = value;
			}
		}

		[JsonProperty("certificateType")]
		public DebtorFinance.CertificateKind CertificateType
		{
			get
			{
				return certificateType;
			}
			set
			{
				certificateType = value;
			}
		}

		/// <summary>
		/// Date is nullable, so a missing certificate date stays null; reading and writing go
		/// through NullableDateConverter instead of Json.NET's default date handling.
		/// </summary>
		[JsonProperty("date"), JsonConverter(typeof(NullableDateConverter))]
		public DateTime? Date
		{
			get
			{
				return date;
			}
			set
			{
				date = value;
			}
		}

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

		[JsonProperty("docFilePath")]
		public string DocFilePath
		{
			get
			{
				return docFilePath;
			}
			set
			{
				docFilePath = value;
			}
		}

		/// <summary>
		/// Returns null for any kind without a case here, so callers must handle null; isSon only
		/// matters for AdoptionCertificate, where true and false pick different titles.
		/// </summary>
		internal static string GetCertificateTitle(DebtorFinance.CertificateKind kind, bool isSon = false)
		{
			switch (kind)
			{
			case DebtorFinance.CertificateKind.BirthCertificate: 		return "Свидетельство о рождении";
			case DebtorFinance.CertificateKind.AdoptionCertificate: 	return isSon ? "Свидетельство об усыновлении" : "Свидетельство об удочерении";
			case DebtorFinance.CertificateKind.MarriageCertificate: 	return "Свидетельство о заключении брака";
			case DebtorFinance.CertificateKind.DivorceCertificate: 	return "Свидетельство о расторжении брака";
			case DebtorFinance.CertificateKind.DeathCertificate: 		return "Свидетельство о смерти";
			case DebtorFinance.CertificateKind.LegacyCertificate: 	return "Свидетельство о праве на наследство";
			}
			return null;
		}

		private string name;

		private DebtorFinance.CertificateKind certificateType;

		private DateTime? date;

		private string serial;

		private string number;

		private string givenBy;

		private string docFilePath;
	}
}
