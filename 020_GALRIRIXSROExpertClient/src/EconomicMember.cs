using System;
using System.Collections;
using System.Xml;
using System.Xml.Serialization;

namespace GALRIRIX.SROExpert.Client
{
	/// <summary>
	/// ПредприЯтие (Организация + ИП)
	/// </summary>
	public abstract class EconomicMember
	{
		/// <summary>ИНН</summary>
		public string inn = string.Empty;
		/// <summary>Дата постановки на учет в налоговых органах</summary>
		public DateTime innDate = DateTime.MinValue;
		/// <summary>Сведения о государств.регистрации</summary>
		public EconomicRegInfo regInfo;
		/// <summary>Информация о финансовом состоянии</summary>
		public EconomicState stateInfo;
		/// <summary>
		/// Сведения о счетах в кредитных учреждениях
		/// </summary>
		[XmlElement( "Accounts", typeof( BankAccount ) )] 
		public ArrayList Accounts;
		/// <summary>
		/// Сведения о юридическом адресе организации
		/// </summary>
		public Address regAddress;
		/// <summary>
		/// Сведения о фактическом адресе организации
		/// </summary>
		public Address factAddress;
		/// <summary>
		/// Телефон
		/// </summary>
		public string phone = string.Empty;
		/// <summary>
		/// Мобильный телефон
		/// </summary>
		public string celphone = string.Empty;
		/// <summary>
		/// Факс
		/// </summary>
		public string fax = string.Empty;
		
		/// <summary>
		/// Полное наименование для ЮЛ
		/// Фамилия, имя, отчество для ФЛ
		/// </summary>
		abstract public string Fullname { get; }
		/// <summary>
		/// Краткое наименование для ЮЛ
		/// Фамилия, (инициал имени).(инициал отчества). для ФЛ
		/// </summary>
		abstract public string Shortname { get; }
		/// <summary>
		/// Описание типа предприятия (Физлицо, Организация или Банк)
		/// </summary>
		abstract public string Description { get; }

		/// <summary>
		/// Конструктор по умолчанию
		/// </summary>
		public EconomicMember() {}

		/// <summary>
		/// Является ли фирма организацией? (Иначе - физлицо)
		/// </summary>
		public bool IsOrganization() { return this is Organization; }

		/// <summary>
		/// Является ли экономическое лицо физическим?
		/// </summary>
		public bool IsPerson() { return this is Person; }

		/// <summary>
		/// Derived types extend this method; it covers the tax date, registration info and
		/// financial state. Nested collections follow the same normalization.
		/// </summary>
		public virtual void NormalizeNullDates()
		{
			DateTimeUtil.NormalizeNullDate( ref innDate );
			if( regInfo != null   ) regInfo.NormalizeNullDates();
			if( stateInfo != null ) stateInfo.NormalizeNullDates();
		}
	}

	/// <summary>
	/// Организация
	/// </summary>
	[Serializable]
	public class Organization : EconomicMember
	{
		/// <summary>КПП</summary>
		public string kpp = string.Empty;
		/// <summary>Полное наименование</summary>
		public string longname = string.Empty;
		/// <summary>Краткое наименование</summary>
		public string briefname = string.Empty;
		/// <summary>Руководитель</summary>
		public Emploee director;
		/// <summary>
		/// Наименование типа организации
		/// </summary>
		static public string desc = "Организация";

		/// <value>Полное наименование</value>
		public override string Fullname  { get { return longname; } }
		/// <value>Краткое наименование</value>
		public override string Shortname { get { return briefname; } }
		/// <value>Описание типа организации</value>
		public override string Description { get { return desc; } }

		/// <summary>
		/// Конструктор по умолчанию
		/// </summary>
		public Organization() {}

		/// <summary>
		/// Конструктор создания организации по фирм. наименованиям
		/// </summary>
		public Organization ( string fullname, string shortname, string inn )
		{
			// The constructor sets inn directly and the names through ChangeFullName.
			this.inn = inn;
			ChangeFullName( fullname, shortname );
		}

		/// <summary>
		/// Изменить наименоваие организации
		/// </summary>
		public void ChangeFullName( string fullname, string shortname )
		{
			longname = fullname;
			briefname = shortname;
		}

		/// <summary>
		/// Also resets the director's person dates after the base data.
		/// </summary>
		public override void NormalizeNullDates()
		{
			base.NormalizeNullDates();
			if( director != null ) director.NormalizeNullDates();
		}
	}

	/// <summary>
	/// Банк
	/// </summary>
	[Serializable]
	public class Bank: Organization
	{	
		/// <summary>Корр. счет в ЦБ</summary>
		public string ks = string.Empty;
		/// <summary>БИК банка</summary>
		public string bik = string.Empty;

		/// <summary>
		/// Конструктор по умолчанию
		/// </summary>
		public Bank() {}

		/// <summary>
		/// Конструктор создания банка
		/// </summary>
		public Bank( string fullname, string shortname, string inn, string ks, string bik ) : 
			base ( fullname, shortname, inn )
		{
			this.ks = ks;
			this.bik = bik;
		}
	}

	/// <summary>
	/// Физическое лицо
	/// </summary>
	[Serializable]
	public class Person: EconomicMember
	{
		/// <summary>Паспорт</summary>
		public Passport passport;
		/// <summary>Имя</summary>
		public string firstname = string.Empty;
		/// <summary>Отчество</summary>
		public string middlename = string.Empty;
		/// <summary>Фамилия</summary>
		public string lastname = string.Empty;
		/// <summary>
		/// Описание типа экономического лица
		/// </summary>
		static public string desc = "Физическое лицо";

		/// <value>Описание типа экономического лица</value>
		public override string Description { get { return desc; } }
		/// <value>Фамилия, имя, отчество</value>
		public override string Fullname
		{ 
			get 
			{
				string fullname = lastname;
				// Empty parts are skipped so no double spaces appear, but a null part is not equal
				// to string.Empty and is still appended with a space.
				if( firstname  != string.Empty ) fullname += " " + firstname;
				if( middlename != string.Empty ) fullname += " " + middlename;
				return fullname;
			} 
		}

		/// <value>Фамилия, (инициал имени).(инициал отчества).</value>
		public override string Shortname
		{ 
			get 
			{
				string shortname = lastname;
				// Initials are added only when both names are non-empty. Example: lastname
				// "Ivanov", firstname "Petr", middlename "Sergeevich" gives "Ivanov P.S.".
				if( firstname  != string.Empty && middlename != string.Empty ) 
				{
					shortname += " ";
					shortname += firstname[0];
					shortname += ".";
					shortname += middlename[0];
					shortname += ".";
				}
				return shortname;
			} 
		}
		/// <summary>
		/// Является ли частным предпринимателем?
		/// </summary>
		public bool IsBusinessman() 
		{ 
			// True only when registration info exists and its ogrn is not empty.
			return ( regInfo!=null && regInfo.ogrn != string.Empty ); 
		}

		/// <summary>
		/// Конструктор по умолчанию
		/// </summary>
		public Person() {}

		/// <summary>
		/// Конструктор создания ФЛ
		/// </summary>
		public Person ( string firstname, string middlename, string lastname, string inn )
		{
			this.inn = inn;
			ChangeFullName( firstname, middlename, lastname );
		}

		/// <summary>
		/// Изменить ФИО
		/// </summary>
		public void ChangeFullName( string firstname, string middlename, string lastname)
		{
			this.firstname = firstname;
			this.middlename = middlename;
			this.lastname = lastname;
		}
	}

	/// <summary>
	/// Служащий Организации
	/// </summary>
	[Serializable]
	public class Emploee
	{
		/// <summary>
		/// Сотрудник
		/// </summary>
		public Person person;
		/// <summary>
		/// Должность
		/// </summary>
		public string position = string.Empty;

		/// <summary>
		/// Конструктор по умолчанию
		/// </summary>
		public Emploee() 
		{
			// The default constructor always supplies a Person, so person is not null after it.
			person = new Person();
		}

		public void NormalizeNullDates()
		{
			if( person != null ) person.NormalizeNullDates();
		}
		
		/// <summary>
		/// Конструктор создания сотрудника
		/// </summary>
		public Emploee( string position, Person person ) 
		{
			this.person = person;
			this.position = position;
		}
	}
}
