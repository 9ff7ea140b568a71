using System.Collections;
using System.Windows.Forms;
using GALRIRIX.Common.Controls;

namespace GALRIRIX.Economic.Subjects
{
	/// <summary>
	/// Base of the length checkers: cuts a text to its limit and records the cut field's name.
	/// </summary>
	public class FieldChecker_base
	{
		/// <summary>
		/// Limit given to a field nobody sets: the default length of a text box.
		/// </summary>
		public const int NoLimit = 32767;

		/// <summary>
		/// Null stays null; text longer than MaxLength is cut, and name is appended to cut_fields,
		/// which is created on first use.
		/// </summary>
		protected static string FixLengthField(string text, string name, int MaxLength, ref ArrayList cut_fields)
		{
			if (text == null || text.Length <= MaxLength)
				return text;
			if (cut_fields == null)
				cut_fields = new ArrayList();
			cut_fields.Add(name);
			return text.Substring(0, MaxLength);
		}
	}

	public class AddressLengthFieldsChecker : FieldChecker_base
	{
		public int MaxLength_ZipCode = NoLimit;
		public int MaxLength_Province = NoLimit;
		public int MaxLength_City = NoLimit;
		public int MaxLength_AddresLine = NoLimit;

		public void SetMaxLengthForControls(AddressPicker picker)
		{
			picker.txtIndex.MaxLength = MaxLength_ZipCode;
			picker.textBoxRegion.MaxLength = MaxLength_Province;
			picker.txtCity.MaxLength = MaxLength_City;
			picker.txtAddr.MaxLength = MaxLength_AddresLine;
		}

		/// <summary>
		/// title names the address in the warning, e.g. "юридический адрес".
		/// </summary>
		public void Check(IAddress a, string title, ref ArrayList cut_fields)
		{
			if (a == null) return;
			a.ZipCode = FixLengthField(a.ZipCode, title + ": индекс", MaxLength_ZipCode, ref cut_fields);
			a.Province = FixLengthField(a.Province, title + ": регион", MaxLength_Province, ref cut_fields);
			a.City = FixLengthField(a.City, title + ": город", MaxLength_City, ref cut_fields);
			a.AddressLine = FixLengthField(a.AddressLine, title + ": адрес", MaxLength_AddresLine, ref cut_fields);
		}
	}

	public class LegalPersonLengthFieldsChecker : FieldChecker_base
	{
		public int MaxLength_Name = NoLimit;
		public int MaxLength_ShortName = NoLimit;
		public int MaxLength_NameTo = NoLimit;

		public void Check(ILegalPersonName lp, ref ArrayList cut_fields)
		{
			lp.Name = FixLengthField(lp.Name, "наименование", MaxLength_Name, ref cut_fields);
			lp.ShortName = FixLengthField(lp.ShortName, "краткое наименование", MaxLength_ShortName, ref cut_fields);
			lp.NameTo = FixLengthField(lp.NameTo, "кому", MaxLength_NameTo, ref cut_fields);
		}
	}

	public class NaturalPersonLengthFieldsChecker : FieldChecker_base
	{
		public int MaxLength_LastName = NoLimit;
		public int MaxLength_FirstName = NoLimit;
		public int MaxLength_MiddleName = NoLimit;

		public void Check(INaturalPersonName np, ref ArrayList cut_fields)
		{
			np.LastName = FixLengthField(np.LastName, "фамилия", MaxLength_LastName, ref cut_fields);
			np.FirstName = FixLengthField(np.FirstName, "имя", MaxLength_FirstName, ref cut_fields);
			np.MiddleName = FixLengthField(np.MiddleName, "отчество", MaxLength_MiddleName, ref cut_fields);
		}
	}

	/// <summary>
	/// Limits for the additional data of a natural person; none is set yet.
	/// </summary>
	public class AdditinalDataNaturalPersonFieldsChecker : FieldChecker_base
	{
	}

	/// <summary>
	/// Limits for the additional data of a legal person; none is set yet.
	/// </summary>
	public class AdditionalDataLegalPersonFieldsChecker : FieldChecker_base
	{
	}

	/// <summary>
	/// Limits for custom fields; none is set yet.
	/// </summary>
	public class CustomFieldsChecker : FieldChecker_base
	{
	}

	/// <summary>
	/// Cuts the fields of a counterparty to the limits of the store and lists the cut ones.
	/// </summary>
	public class LengthFieldsChecker : FieldChecker_base
	{
		public AddressLengthFieldsChecker address_checker;
		public LegalPersonLengthFieldsChecker legal_checker;
		public NaturalPersonLengthFieldsChecker natural_checker;
		public AdditionalDataLegalPersonFieldsChecker legal_additional_checker;
		public AdditinalDataNaturalPersonFieldsChecker natural_additional_checker;
		public CustomFieldsChecker custom_fields_checker;

		public int MaxLength_Note = NoLimit;
		public int MaxLength_EMail = NoLimit;
		public int MaxLength_Phone = NoLimit;

		public int MaxLength_Name { get { return legal_checker.MaxLength_Name; } }
		public int MaxLength_ShortName { get { return legal_checker.MaxLength_ShortName; } }
		public int MaxLength_NameTo { get { return legal_checker.MaxLength_NameTo; } }

		public LengthFieldsChecker()
			: this(new AddressLengthFieldsChecker(), new LegalPersonLengthFieldsChecker(), new NaturalPersonLengthFieldsChecker(),
				new AdditionalDataLegalPersonFieldsChecker(), new AdditinalDataNaturalPersonFieldsChecker(), new CustomFieldsChecker())
		{
		}

		public LengthFieldsChecker(AddressLengthFieldsChecker address_checker, LegalPersonLengthFieldsChecker legal_checker,
			NaturalPersonLengthFieldsChecker natural_checker, AdditionalDataLegalPersonFieldsChecker legal_additional_checker,
			AdditinalDataNaturalPersonFieldsChecker natural_additional_checker, CustomFieldsChecker custom_fields_checker)
		{
			this.address_checker = address_checker;
			this.legal_checker = legal_checker;
			this.natural_checker = natural_checker;
			this.legal_additional_checker = legal_additional_checker;
			this.natural_additional_checker = natural_additional_checker;
			this.custom_fields_checker = custom_fields_checker;
		}

		public void Check(ISubject em, ref ArrayList cut_fields)
		{
			em.Note = FixLengthField(em.Note, "примечание", MaxLength_Note, ref cut_fields);
			em.Email = FixLengthField(em.Email, "e-mail", MaxLength_EMail, ref cut_fields);
			IPhoned phoned = em as IPhoned;
			if (phoned != null)
				phoned.Phone = FixLengthField(phoned.Phone, "телефон", MaxLength_Phone, ref cut_fields);
			IFullAddressed full = em as IFullAddressed;
			if (full != null)
			{
				address_checker.Check(full.Address, "почтовый адрес", ref cut_fields);
				address_checker.Check(full.LegalAddress, "юридический адрес", ref cut_fields);
				address_checker.Check(full.RealAddress, "фактический адрес", ref cut_fields);
			}
			else
				address_checker.Check(em.Address, "адрес", ref cut_fields);
			if (em is ILegalPersonName)
				legal_checker.Check((ILegalPersonName)em, ref cut_fields);
			if (em is INaturalPersonName)
				natural_checker.Check((INaturalPersonName)em, ref cut_fields);
		}
	}
}
