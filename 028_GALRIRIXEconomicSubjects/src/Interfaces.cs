using System;
using System.Collections;
using GALRIRIX.BLL;
using GALRIRIX.Common.USettings;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects
{
	/// <summary>
	/// Контрагент: физическое или юридическое лицо с адресом и электронной почтой.
	/// </summary>
	public interface ISubject : IEconomicItem, INoteable
	{
		string Email { get; set; }
		IAddress Address { get; }
	}

	/// <summary>
	/// Адрес: индекс, область, город и улица с домом.
	/// </summary>
	public interface IAddress : IAddressWithCustomProvince
	{
	}

	/// <summary>
	/// Контрагент, у которого Address - почтовый адрес.
	/// </summary>
	public interface IPostAddressed
	{
		IAddress Address { get; }
	}

	public interface ILegalAddressed
	{
		IAddress LegalAddress { get; }
	}

	public interface IRealAddressed
	{
		IAddress RealAddress { get; }
	}

	/// <summary>
	/// Контрагент с почтовым (Address), юридическим и фактическим адресами.
	/// </summary>
	public interface IFullAddressed : IPostAddressed, ILegalAddressed, IRealAddressed
	{
	}

	/// <summary>
	/// Контрагент с тремя адресами и типом адреса по умолчанию.
	/// </summary>
	public interface IFullDefAddressed : IFullAddressed
	{
		UI.AddressType DefaultAddressType { get; set; }
		/// <summary>
		/// Адрес того типа, что выбран по умолчанию.
		/// </summary>
		IAddress DefaultAddress { get; }
	}

	/// <summary>
	/// Контрагент с тремя адресами, типом адреса по умолчанию и типом адреса для уведомлений.
	/// </summary>
	public interface IFullDefNotifyAddressed : IFullDefAddressed
	{
		UI.AddressType AddressTypeForNotify { get; set; }
	}

	public interface IPhoned : ISubject
	{
		string Phone { get; set; }
	}

	public interface ISenderable
	{
		bool IsSender { get; set; }
	}

	public interface IBlocked
	{
		/// <summary>
		/// Кто заблокировал контрагента; null или пустая строка - не заблокирован.
		/// </summary>
		string Blocker { get; set; }
	}

	public interface IPerformer
	{
		bool IsPerformer { get; set; }
	}

	public interface IManaged
	{
	}

	public interface INaturalPersonName
	{
		string FirstName { get; set; }
		string MiddleName { get; set; }
		string LastName { get; set; }
	}

	public interface IPositioned
	{
		string Position { get; set; }
	}

	/// <summary>
	/// Руководитель: ФИО, должность и документ-основание.
	/// </summary>
	public interface IChiefInfo : INaturalPersonName, IPositioned
	{
		string DocumentBase { get; set; }
	}

	public interface IRussianTaxInfo
	{
		string INN { get; set; }
		string OKFS { get; set; }
		string OKOPF { get; set; }
		string OKPO { get; set; }
		string OKVED { get; set; }
		IChiefInfo Chief { get; }
	}

	public interface IRussianTaxInfoLegalPerson : IRussianTaxInfo
	{
		string KPP { get; set; }
		string OGRN { get; set; }
	}

	public interface IRussianTaxInfoNaturalPerson : IRussianTaxInfo
	{
		string OGRNIP { get; set; }
	}

	public interface ILegalPersonName
	{
		string Name { get; set; }
		string ShortName { get; set; }
		string NameTo { get; set; }
	}

	public interface ILegalPerson : ISubject, ILegalPersonName
	{
	}

	public interface INaturalPersonPassportInfo
	{
		string Series { get; set; }
		string Number { get; set; }
		string WhoIssued { get; set; }
		DateTime? DateOfIssuance { get; set; }
	}

	public interface INaturalPersonPassported
	{
		INaturalPersonPassportInfo Passport { get; }
	}

	public interface IBorn
	{
		DateTime? BirthDate { get; set; }
		string BirthPlace { get; set; }
	}

	public interface IEmployee : IPositioned
	{
		string Organization { get; set; }
	}

	public interface INaturalPerson : ISubject, INaturalPersonName
	{
	}

	/// <summary>
	/// Дополнительные данные физического лица: паспорт, рождение, место работы.
	/// </summary>
	public interface IAdditionalDataNaturalPerson : INaturalPersonPassported
	{
		IChiefInfo Chief { get; }
	}

	/// <summary>
	/// Дополнительные данные юридического лица: налоговые реквизиты.
	/// </summary>
	public interface IAdditionalDataLegalPerson : IRussianTaxInfoLegalPerson
	{
	}

	public interface IBankInfo
	{
		string BIK { get; set; }
		string KS { get; set; }
		string RKC { get; set; }
	}

	public interface IBank : ILegalPerson
	{
		IBankInfo BankInfo { get; }
	}

	public interface IBankAccount
	{
		ISubject Subject { get; }
		IBank Bank { get; set; }
		string RS { get; set; }
		string Note { get; set; }
		void Delete();
	}

	public interface IBankAccounted
	{
		IList BankAccounts { get; }
		IBankAccount MainBankAccount { get; set; }
		IBankAccount AddBankAccount(IBank b);
	}

	public interface IBankHome
	{
		IList Banks { get; }
		IBank AddBank(ITransaction t);
		IList SearchBanks(string txt, int PortionSize, int Position, ref int Count);
	}

	public interface IContactType
	{
		string Name { get; set; }
	}

	public interface IContactInfo
	{
		string text { get; set; }
		string Note { get; set; }
		IContactType ContactType { get; set; }
		bool IsPublic { get; set; }
		void Delete();
	}

	public interface IContacted
	{
		IList Contacts { get; }
		IContactInfo AddContactInfo(IContactType ct);
	}

	public interface IOwnershipForm
	{
		string OKFS { get; }
		string Name { get; }
	}

	public interface IOrganizationalForm
	{
		string OKOPF { get; }
		string Name { get; }
	}

	/// <summary>
	/// Счетчики нумерации документов.
	/// </summary>
	public interface INumbers
	{
		int LastNumber { get; set; }
		int YearLastNumber { get; set; }
		DateTime LastGenerationTime { get; set; }
	}

	public interface INumberingSettings : INumbers
	{
		string Template { get; set; }
	}

	public interface IFullNumberingSettings
	{
		INumberingSettings IncomingNumberingSettings { get; }
		INumberingSettings OutcomingNumberingSettings { get; }
	}

	/// <summary>
	/// Сведения об ошибке со стороны кода приложения.
	/// </summary>
	public interface IPersonTypeCheck
	{
		bool Error { get; set; }
		string Type { get; set; }
	}

	/// <summary>
	/// Хранилище контрагентов, в которое пишет импорт.
	/// </summary>
	public interface IHome : IHomeBase
	{
		bool UseInitialForDuplicates { get; set; }
		ILegalPerson AddLegalPerson(ITransaction t);
		INaturalPerson AddNaturalPerson(ITransaction t);
	}
}
