/*
 * Static helpers that copy counterparty data between objects and write it to XML or read it back,
 * for companies (LegalPersonUtil) and persons (NaturalPersonUtil). Both copy paths start with
 * SubjectUtil.CopyFromToSubject, copy the fields of their own type, and then test optional
 * interfaces with `as`, so a group is copied only when both objects support it. Each writer emits
 * one element per field. Each reader walks forward to its own end tag, offering each element first
 * to SubjectXml.ReadField and passing the unmatched ones to SubjectXml.ReadTaxField.
 * NumberingSettingsUtil and StringUtil are small copy and date helpers.
 */
using System;
using System.Collections;
using System.Globalization;
using System.Xml;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects
{
	/// <summary>
	/// Обработка юридических лиц: наименования, копирование, запись в XML и чтение из него.
	/// </summary>
	public class LegalPersonUtil
	{
		/// <summary>
		/// Краткое наименование, а если его нет - полное.
		/// </summary>
		public static string NameForList(ILegalPerson em)
		{
			// A null or empty short name falls back to the full name, and a null full name becomes
			// "". For example, ShortName "" and Name null give "", never null.
			return string.IsNullOrEmpty(em.ShortName) ? (em.Name ?? "") : em.ShortName;
		}

		public static string FullName(ILegalPerson em)
		{
			// Same as NameForList with the order reversed: the full name comes first and the short
			// name is the fallback.
			return string.IsNullOrEmpty(em.Name) ? (em.ShortName ?? "") : em.Name;
		}

		/// <summary>
		/// Plain overwrite: null values in the source are copied as null.
		/// </summary>
		public static void CopyFromTo(ILegalPersonName from, ILegalPersonName to)
		{
			to.Name = from.Name;
			to.ShortName = from.ShortName;
			to.NameTo = from.NameTo;
		}

		/// <summary>
		/// Копирует общие поля контрагента, наименования, налоговые данные, банковские счета и
		/// дополнительные поля - те, что есть у обеих сторон.
		/// </summary>
		public static void CopyFromTo(ILegalPerson from, ILegalPerson to)
		{
			SubjectUtil.CopyFromToSubject(from, to);
			CopyFromTo((ILegalPersonName)from, (ILegalPersonName)to);
			// The tax fields, KPP and OGRN are copied only when both objects implement the company
			// tax interface; otherwise the target keeps its values.
			IRussianTaxInfoLegalPerson tax_from = from as IRussianTaxInfoLegalPerson;
			IRussianTaxInfoLegalPerson tax_to = to as IRussianTaxInfoLegalPerson;
			if (tax_from != null && tax_to != null)
			{
				RussianTaxInfoUtil.CopyFromTo(tax_from, tax_to);
				tax_to.KPP = tax_from.KPP;
				tax_to.OGRN = tax_from.OGRN;
			}
			// CopyBankAccounts appends to the target's list, so a target that already has accounts
			// ends up with both sets.
			RussianTaxInfoUtil.CopyBankAccounts(from as IBankAccounted, to as IBankAccounted);
			RussianTaxInfoUtil.CopyCustomFields(from as ICustomFields, to as ICustomFields);
		}

		public static void WriteToXml(XmlWriter writer, ILegalPerson em)
		{
			// Elements are written in this order: names, then tax fields if present, then the
			// shared fields through SubjectUtil.WriteFieldsToXml. ReadFromXml matches elements by
			// name, so it does not depend on this order.
			writer.WriteStartElement("LegalPerson");
			writer.WriteElementString("Name", em.Name);
			writer.WriteElementString("ShortName", em.ShortName);
			writer.WriteElementString("NameTo", em.NameTo);
			IRussianTaxInfoLegalPerson tax = em as IRussianTaxInfoLegalPerson;
			if (tax != null)
			{
				RussianTaxInfoUtil.WriteToXml(writer, tax);
				writer.WriteElementString("KPP", tax.KPP);
				writer.WriteElementString("OGRN", tax.OGRN);
			}
			SubjectUtil.WriteFieldsToXml(writer, em);
			writer.WriteEndElement();
		}

		/// <summary>
		/// Читает поля до закрывающего тега LegalPerson; неизвестные элементы пропускаются.
		/// </summary>
		public static void ReadFromXml(XmlReader reader, ILegalPerson em)
		{
			// Each Read moves the reader one node forward. The method returns at the LegalPerson
			// end tag; if the stream ends first, the loop simply stops.
			while (reader.Read())
			{
				if (reader.NodeType == XmlNodeType.Element)
				{
					// The name is saved first because ReadText moves the reader onto the text
					// node, and that node has an empty Name.
					string name = reader.Name;
					if (SubjectXml.ReadField(reader, em)) continue;
					string value = SubjectXml.ReadText(reader);
					// Empty elements, and elements whose next node is not text, are skipped and
					// leave the current value unchanged.
					if (value == null) continue;
					IRussianTaxInfoLegalPerson tax = em as IRussianTaxInfoLegalPerson;
					switch (name)
					{
						case "Name": em.Name = value; break;
						case "ShortName": em.ShortName = value; break;
						case "NameTo": em.NameTo = value; break;
						case "KPP": if (tax != null) tax.KPP = value; break;
						case "OGRN": if (tax != null) tax.OGRN = value; break;
						// Any other name goes to ReadTaxField. If the object lacks the tax
						// interface, tax is null there and the value is ignored.
						default: SubjectXml.ReadTaxField(name, value, tax); break;
					}
				}
				else if (reader.NodeType == XmlNodeType.EndElement && reader.Name == "LegalPerson")
					return;
			}
		}
	}

	/// <summary>
	/// Обработка физических лиц: ФИО, копирование, запись в XML и чтение из него.
	/// </summary>
	public class NaturalPersonUtil
	{
		/// <summary>
		/// "Фамилия Имя Отчество"; пустые части оставляют лишние пробелы.
		/// </summary>
		public static string NameForList(INaturalPerson em)
		{
			return string.Format("{0} {1} {2}", em.LastName, em.FirstName, em.MiddleName);
		}

		public static void CopyFromTo(INaturalPersonName from, INaturalPersonName to)
		{
			to.LastName = from.LastName;
			to.FirstName = from.FirstName;
			to.MiddleName = from.MiddleName;
		}

		/// <summary>
		/// Копирует общие поля контрагента, ФИО и дополнительные данные - те, что есть у обеих сторон.
		/// </summary>
		public static void CopyFromTo(INaturalPerson from, INaturalPerson to)
		{
			SubjectUtil.CopyFromToSubject(from, to);
			CopyFromTo((INaturalPersonName)from, (INaturalPersonName)to);
			// Each optional group (birth data, employment, performer flag, passport, tax data,
			// OGRNIP) is copied only when both objects implement its interface.
			IBorn born_from = from as IBorn, born_to = to as IBorn;
			if (born_from != null && born_to != null)
			{
				born_to.BirthDate = born_from.BirthDate;
				born_to.BirthPlace = born_from.BirthPlace;
			}
			IEmployee empl_from = from as IEmployee, empl_to = to as IEmployee;
			if (empl_from != null && empl_to != null)
			{
				empl_to.Organization = empl_from.Organization;
				empl_to.Position = empl_from.Position;
			}
			IPerformer perf_from = from as IPerformer, perf_to = to as IPerformer;
			if (perf_from != null && perf_to != null)
				perf_to.IsPerformer = perf_from.IsPerformer;
			INaturalPersonPassported pass_from = from as INaturalPersonPassported, pass_to = to as INaturalPersonPassported;
			// StringUtil.Copy overwrites the four fields of the target's Passport object, so both
			// Passport properties must be non-null here.
			if (pass_from != null && pass_to != null)
				StringUtil.Copy(pass_from.Passport, pass_to.Passport);
			IRussianTaxInfo tax_from = from as IRussianTaxInfo, tax_to = to as IRussianTaxInfo;
			if (tax_from != null && tax_to != null)
				RussianTaxInfoUtil.CopyFromTo(tax_from, tax_to);
			// OGRNIP belongs to a separate interface from the common tax fields, so it is checked
			// and copied on its own.
			IRussianTaxInfoNaturalPerson ip_from = from as IRussianTaxInfoNaturalPerson, ip_to = to as IRussianTaxInfoNaturalPerson;
			if (ip_from != null && ip_to != null)
				ip_to.OGRNIP = ip_from.OGRNIP;
			RussianTaxInfoUtil.CopyBankAccounts(from as IBankAccounted, to as IBankAccounted);
			RussianTaxInfoUtil.CopyCustomFields(from as ICustomFields, to as ICustomFields);
		}

		public static void WriteToXml(XmlWriter writer, INaturalPerson em)
		{
			// Unlike the company writer, this one writes no KPP or OGRN elements.
			writer.WriteStartElement("NaturalPerson");
			writer.WriteElementString("LastName", em.LastName);
			writer.WriteElementString("FirstName", em.FirstName);
			writer.WriteElementString("MiddleName", em.MiddleName);
			IRussianTaxInfo tax = em as IRussianTaxInfo;
			if (tax != null)
				RussianTaxInfoUtil.WriteToXml(writer, tax);
			SubjectUtil.WriteFieldsToXml(writer, em);
			writer.WriteEndElement();
		}

		/// <summary>
		/// Читает поля до закрывающего тега NaturalPerson; неизвестные элементы пропускаются.
		/// </summary>
		public static void ReadFromXml(XmlReader reader, INaturalPerson em)
		{
			while (reader.Read())
			{
				if (reader.NodeType == XmlNodeType.Element)
				{
					string name = reader.Name;
					if (SubjectXml.ReadField(reader, em)) continue;
					string value = SubjectXml.ReadText(reader);
					if (value == null) continue;
					switch (name)
					{
						case "LastName": em.LastName = value; break;
						case "FirstName": em.FirstName = value; break;
						case "MiddleName": em.MiddleName = value; break;
						// With no cases for KPP or OGRN, those names also reach ReadTaxField,
						// which has no case for them and ignores them.
						default: SubjectXml.ReadTaxField(name, value, em as IRussianTaxInfo); break;
					}
				}
				else if (reader.NodeType == XmlNodeType.EndElement && reader.Name == "NaturalPerson")
					return;
			}
		}
	}

	/// <summary>
	/// Общие части копирования и записи налоговых данных, счетов и дополнительных полей.
	/// </summary>
	internal class RussianTaxInfoUtil
	{
		/// <summary>
		/// Overwrites the five tax fields, including nulls. The chief's data is copied only when
		/// both Chief objects exist, and the target's Chief object is updated in place, not
		/// replaced.
		/// </summary>
		internal static void CopyFromTo(IRussianTaxInfo from, IRussianTaxInfo to)
		{
			to.INN = from.INN;
			to.OKFS = from.OKFS;
			to.OKOPF = from.OKOPF;
			to.OKPO = from.OKPO;
			to.OKVED = from.OKVED;
			if (from.Chief != null && to.Chief != null)
			{
				// The cast to INaturalPersonName picks the overload that copies only the three
				// name parts.
				NaturalPersonUtil.CopyFromTo((INaturalPersonName)from.Chief, (INaturalPersonName)to.Chief);
				to.Chief.Position = from.Chief.Position;
				to.Chief.DocumentBase = from.Chief.DocumentBase;
			}
		}

		internal static void WriteToXml(XmlWriter writer, IRussianTaxInfo tax)
		{
			writer.WriteElementString("INN", tax.INN);
			writer.WriteElementString("OKFS", tax.OKFS);
			writer.WriteElementString("OKOPF", tax.OKOPF);
			writer.WriteElementString("OKPO", tax.OKPO);
			writer.WriteElementString("OKVED", tax.OKVED);
		}

		/// <summary>
		/// Добавляет получателю счета источника в том же порядке; основной счет источника
		/// становится основным и у получателя.
		/// </summary>
		internal static void CopyBankAccounts(IBankAccounted from, IBankAccounted to)
		{
			// If either side lacks the interface, nothing is copied.
			if (from == null || to == null) return;
			foreach (IBankAccount ba in from.BankAccounts)
			{
				IBankAccount nba = to.AddBankAccount(ba.Bank);
				nba.RS = ba.RS;
				nba.Note = ba.Note;
				// The main account is found by reference. Example: the source has A and B with B
				// as main; the target gets new accounts A' and B', and B' becomes its main
				// account. If the source has no main account, the target's main account is left as
				// it was.
				if (ba == from.MainBankAccount) to.MainBankAccount = nba;
			}
		}

		internal static void CopyCustomFields(ICustomFields from, ICustomFields to)
		{
			// Both objects must implement ICustomFields and both collections must be non-null;
			// otherwise nothing is copied.
			if (from != null && to != null && from.CustomFields != null && to.CustomFields != null)
				CustomFieldsUtil.CopyFromTo(from, to);
		}
	}

	/// <summary>
	/// Чтение из XML полей, общих для всех контрагентов.
	/// </summary>
	internal class SubjectXml
	{
		/// <summary>
		/// Текст текущего элемента или null, если у него нет текста.
		/// </summary>
		internal static string ReadText(XmlReader reader)
		{
			// A self-closing element such as <Note/> gives null without moving the reader.
			if (reader.IsEmptyElement) return null;
			// Otherwise the reader moves one node forward. A text node returns its value and
			// leaves the reader on that node; any other node, such as the end tag of
			// <Note></Note>, gives null.
			if (reader.Read() && reader.NodeType == XmlNodeType.Text) return reader.Value;
			return null;
		}

		/// <summary>
		/// Читает Note, Email, Blocker и адреса (теги те же, что пишет SubjectUtil.WriteFieldsToXml);
		/// false - элемент не из их числа.
		/// </summary>
		internal static bool ReadField(XmlReader reader, ISubject em)
		{
			// IFullAddressed decides where "Address" goes: for a three-address subject it fills
			// the legal address and "AddressPost" fills the postal one. Without that interface
			// both fill em.Address, so whichever comes later wins.
			IFullAddressed full = em as IFullAddressed;
			switch (reader.Name)
			{
				case "Address":
					if (!reader.IsEmptyElement)
						AddressUtil.ReadFromXml(reader, full == null ? em.Address : full.LegalAddress, "Address");
					return true;
				case "AddressPost":
					if (!reader.IsEmptyElement)
						AddressUtil.ReadFromXml(reader, full == null ? em.Address : full.Address, "AddressPost");
					return true;
				case "AddressFact":
					// An actual address is stored only for three-address subjects. The case still
					// returns true, so the element is never passed on as a tax field.
					if (!reader.IsEmptyElement && full != null)
						AddressUtil.ReadFromXml(reader, full.RealAddress, "AddressFact");
					return true;
				case "Note":
					{ string v = ReadText(reader); if (v != null) em.Note = v; return true; }
				case "Email":
					{ string v = ReadText(reader); if (v != null) em.Email = v; return true; }
				case "Blocker":
					{ string v = ReadText(reader); IBlocked b = em as IBlocked; if (v != null && b != null) b.Blocker = v; return true; }
			}
			return false;
		}

		internal static void ReadTaxField(string name, string value, IRussianTaxInfo tax)
		{
			// A null tax object or an unknown name has no effect.
			if (tax == null) return;
			switch (name)
			{
				case "INN": tax.INN = value; break;
				case "OKFS": tax.OKFS = value; break;
				case "OKOPF": tax.OKOPF = value; break;
				case "OKPO": tax.OKPO = value; break;
				case "OKVED": tax.OKVED = value; break;
			}
		}
	}

	public class NumberingSettingsUtil
	{
		/// <summary>
		/// Copies the template, both counters and the last generation time into the target object
		/// in place.
		/// </summary>
		public static void CopyFromTo(INumberingSettings from, INumberingSettings to)
		{
			to.Template = from.Template;
			to.LastNumber = from.LastNumber;
			to.YearLastNumber = from.YearLastNumber;
			to.LastGenerationTime = from.LastGenerationTime;
		}

		public static void CopyFromTo(IFullNumberingSettings from, IFullNumberingSettings to)
		{
			// The incoming and outgoing settings are copied independently, each into the target's
			// existing object.
			CopyFromTo(from.IncomingNumberingSettings, to.IncomingNumberingSettings);
			CopyFromTo(from.OutcomingNumberingSettings, to.OutcomingNumberingSettings);
		}
	}

	/// <summary>
	/// Даты в полях ввода (формат дд.мм.гггг) и копирование паспортных данных.
	/// </summary>
	public class StringUtil
	{
		public static string FormatDate(DateTime date)
		{
			// The invariant culture keeps the dots as separators, and day and month are padded to
			// two digits, e.g. day 5 of month 3 gives "05.03." followed by the four-digit year.
			return date.ToString("dd.MM.yyyy", CultureInfo.InvariantCulture);
		}

		/// <summary>
		/// Пустая или нераспознанная строка дает null.
		/// </summary>
		public static DateTime? ParseDate(string txt)
		{
			DateTime result;
			// The text is trimmed, then parsed with Russian culture, so the dd.MM.yyyy strings
			// made by FormatDate parse back. A whitespace-only string trims to "" and fails,
			// giving null.
			if (!string.IsNullOrEmpty(txt) &&
				DateTime.TryParse(txt.Trim(), CultureInfo.GetCultureInfo("ru-RU"), DateTimeStyles.None, out result))
				return result;
			return null;
		}

		/// <summary>
		/// Overwrites all four fields, including a null issue date.
		/// </summary>
		public static void Copy(INaturalPersonPassportInfo from, INaturalPersonPassportInfo to)
		{
			to.Series = from.Series;
			to.Number = from.Number;
			to.DateOfIssuance = from.DateOfIssuance;
			to.WhoIssued = from.WhoIssued;
		}
	}
}
