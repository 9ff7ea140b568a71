using System;

namespace GALRIRIX.GARTARO.Model.Base
{
    /// <summary>
    /// Plain data holder for a debtor. Every property simply stores what it is given, with no
    /// validation, defaulting, or derivation. The two manager name sets
    /// (ManagerFirstname/ManagerLastname/ManagerMiddlename and FirstName/LastName/MiddleName) have
    /// separate backing fields, so setting one set never updates the other. Callers must write to
    /// whichever set the reader expects.
    /// </summary>
    public class DebtorModel
    {
        #region Поля

        /// <summary>
        /// ID Должника
        /// </summary>
        private Guid _deptorId;

        /// <summary>
        /// Полное наименование
        /// </summary>
        private string _fullname;

        /// <summary>
        /// Краткое наименование
        /// </summary>
        private string _name;

        /// <summary>
        /// Категория должника
        /// </summary>
        private string _category;

        /// <summary>
        /// ИНН
        /// </summary>
        private string _inn;

        /// <summary>
        /// КПП
        /// </summary>
        private string _kpp;

        /// <summary>
        /// Индекс на юридическом адресе
        /// </summary>
        private string _postIndex;

        /// <summary>
        /// Регион на юридическом адресе
        /// </summary>
        private string _region1;

        /// <summary>
        /// Город на юридическом адресе
        /// </summary>
        private string _city;

        /// <summary>
        /// Юридический адрес
        /// </summary>
        private string _aaddress;

        /// <summary>
        /// Индекс на почтовом адресе
        /// </summary>
        private string _postIndex2;

        /// <summary>
        /// Регион на почтовом адресе
        /// </summary>
        private string _region2;

        /// <summary>
        /// Город на почтовом адресе
        /// </summary>
        private string _city2;

        /// <summary>
        /// Почтовый адрес
        /// </summary>
        private string _aaddress2;

        /// <summary>
        /// Телефонный код
        /// </summary>
        private string _phoneCode;

        /// <summary>
        /// Телефон
        /// </summary>
        private string _phone;

        /// <summary>
        /// Факс
        /// </summary>
        private string _fax;

        /// <summary>
        /// Сотовый
        /// </summary>
        private string _celphone;

        /// <summary>
        /// ОГРН
        /// </summary>
        private string _ogrn;

        /// <summary>
        /// Р/С
        /// </summary>
        private string _account;

        /// <summary>
        /// ОКВЭД
        /// </summary>
        private string _okved;

        /// <summary>
        /// Окпо
        /// </summary>
        private string _okpo;

        /// <summary>
        /// ID Головной конторы организации
        /// </summary>
        private string _accountContactId;

        /// <summary>
        /// Имя руководителя
        /// </summary>
        private string _managerFirstname;

        /// <summary>
        /// Фамилия  руководителя
        /// </summary>
        private string _managerLastname;

        /// <summary>
        /// Отчество  руководителя
        /// </summary>
        private string _managerMiddlename;

        /// <summary>
        /// Тип  руководителя
        /// </summary>
        private string _managerType;

        /// <summary>
        /// Работодатель
        /// </summary>
        private string _employer;

        /// <summary>
        /// Статус организации
        /// </summary>
        private int _activity;

        /// <summary>
        /// Закрыто основание
        /// </summary>
        private int _closed;

        /// <summary>
        /// Номер основания для исключения из ЕГРЮЛ
        /// </summary>
        private string _egrulexclusionnumber;

        /// <summary>
        /// Дата основания для исключения из ЕГРЮЛ
        /// </summary>
        private string _egrulexclusiondate;

        /// <summary>
        /// ИФНС
        /// </summary>
        private string _ifnsId;

        /// <summary>
        /// Должник является кредитной организацией, страховой организацией (в том числе страховой медицинской организацией), инвестиционный фонд, негосударственный пенсионный фонд, профессиональным участником рынка ценных бумаг, клиринговой организацией
        /// </summary>
        private string _securitylevel;

        /// <summary>
        /// This is a string, not a number, so no numeric parsing or range check happens on
        /// assignment.
        /// </summary>
        private string _territoryfactor; // Расчетный поясной коэффициент для отчета по страховым взносам

        /// <summary>
        /// SyncId is a Guid here but a string on ContactModel. Code that copies between the two
        /// models must convert it.
        /// </summary>
        private Guid _syncId; // Идентификатор системной записи

        private string _fssReg; // Регистрационный номер в Фонде социального страхования
        private string _pfrReg; // Регистрационный номер в Пенсионном фонде

        private string _firstName; //Имя руководителя
        private string _lastName; //Фамилия руководителя
        private string _middleName; //Отчество руководителя

        /// <summary>
        /// The genitive forms are stored, not computed from FirstName, LastName, and MiddleName.
        /// Changing the base name leaves these values as they were.
        /// </summary>
        private string _padezhFirstName; //Имя руководителя в родительном падеже
        private string _padezhLastName; //Фамилия руководителя в родительном падеже
        private string _padezhMiddleName; //Отчество руководителя в родительном падеже

        /// <summary>
        /// Sex is an int that defaults to 0, and any value is accepted.
        /// </summary>
        private int _sex; //Пол руководителя

        private string _snils; //СНИЛС Должника (ФЛ)

        private string _email;

        #endregion

        #region Полоя

        /// <summary>
        /// DeptorId keeps this spelling, and it is a value type, so it is never null.
        /// </summary>
        public Guid DeptorId
        {
            get => _deptorId;
            set => _deptorId = value;
        }

        public string Fullname
        {
            get => _fullname;
            set => _fullname = value;
        }

        public string Name
        {
            get => _name;
            set => _name = value;
        }

        public string Category
        {
            get => _category;
            set => _category = value;
        }

        /// <summary>
        /// Inn, Kpp, Ogrn, Okpo, and similar codes are strings, so leading zeros are kept as
        /// entered.
        /// </summary>
        public string Inn
        {
            get => _inn;
            set => _inn = value;
        }

        public string Kpp
        {
            get => _kpp;
            set => _kpp = value;
        }

        public string PostIndex
        {
            get => _postIndex;
            set => _postIndex = value;
        }

        public string Region1
        {
            get => _region1;
            set => _region1 = value;
        }

        public string City
        {
            get => _city;
            set => _city = value;
        }

        public string AAddress
        {
            get => _aaddress;
            set => _aaddress = value;
        }

        public string PostIndex2
        {
            get => _postIndex2;
            set => _postIndex2 = value;
        }

        public string Region2
        {
            get => _region2;
            set => _region2 = value;
        }

        public string City2
        {
            get => _city2;
            set => _city2 = value;
        }

        public string AAddress2
        {
            get => _aaddress2;
            set => _aaddress2 = value;
        }

        public string PhoneCode
        {
            get => _phoneCode;
            set => _phoneCode = value;
        }

        public string Phone
        {
            get => _phone;
            set => _phone = value;
        }

        public string Fax
        {
            get => _fax;
            set => _fax = value;
        }

        public string Celphone
        {
            get => _celphone;
            set => _celphone = value;
        }

        public string Ogrn
        {
            get => _ogrn;
            set => _ogrn = value;
        }

        public string Account
        {
            get => _account;
            set => _account = value;
        }

        public string Okved
        {
            get => _okved;
            set => _okved = value;
        }

        public string Okpo
        {
            get => _okpo;
            set => _okpo = value;
        }

        public string AccountContactId
        {
            get => _accountContactId;
            set => _accountContactId = value;
        }

        /// <summary>
        /// This is the first manager name set. It is independent of FirstName, LastName, and
        /// MiddleName below.
        /// </summary>
        public string ManagerFirstname
        {
            get => _managerFirstname;
            set => _managerFirstname = value;
        }

        public string ManagerLastname
        {
            get => _managerLastname;
            set => _managerLastname = value;
        }

        public string ManagerMiddlename
        {
            get => _managerMiddlename;
            set => _managerMiddlename = value;
        }

        public string ManagerType
        {
            get => _managerType;
            set => _managerType = value;
        }

        /// <summary>
        /// Работодатель - Наименование
        /// </summary>
        public string Employer
        {
            get => _employer;
            set => _employer = value;
        }

        /// <summary>
        /// Статус организации
        /// </summary>
        public int Activity
        {
            // Activity defaults to 0, and any int value is accepted. Its meaning is decided by
            // callers, not by this class.
            get => _activity;
            set => _activity = value;
        }

        /// <summary>
        /// Закрыто основание
        /// </summary>
        public int Closed
        {
            // Closed defaults to 0 and has no link to Activity. The two can be set in any
            // combination.
            get => _closed;
            set => _closed = value;
        }

        /// <summary>
        /// Номер основания для исключения из ЕГРЮЛ - Закрытие
        /// </summary>
        public string Egrulexclusionnumber
        {
            get => _egrulexclusionnumber;
            set => _egrulexclusionnumber = value;
        }

        /// <summary>
        /// Дата основания для исключения из ЕГРЮЛ - Закрытие
        /// </summary>
        public string Egrulexclusiondate
        {
            // The exclusion date is a string and is not parsed. It is set separately from
            // Egrulexclusionnumber, so either one may be null while the other is set.
            get => _egrulexclusiondate;
            set => _egrulexclusiondate = value;
        }

        /// <summary>
        /// ИФНС (для ЮЛ указывать ИФНС, в которой она состоит на учете)
        /// </summary>
        public string IfnsId
        {
            get => _ifnsId;
            set => _ifnsId = value;
        }

        /// <summary>
        /// Должник является кредитной организацией, страховой организацией (в том числе страховой медицинской организацией), инвестиционный фонд, негосударственный пенсионный фонд, профессиональным участником рынка ценных бумаг, клиринговой организацией
        /// </summary>
        public string Securitylevel
        {
            // Despite the name, this holds free text rather than a numeric level or a flag.
            get => _securitylevel;
            set => _securitylevel = value;
        }

        /// <summary>
        /// Расчетный поясной коэффициент для отчета по страховым взносам
        /// </summary>
        public string Territoryfactor
        {
            get => _territoryfactor;
            set => _territoryfactor = value;
        }

        /// <summary>
        /// Идентификатор системной записи
        /// </summary>
        public Guid SyncId
        {
            get => _syncId;
            set => _syncId = value;
        }

        /// <summary>
        /// Регистрационный номер в Фонде социального страхования
        /// </summary>
        public string FssReg
        {
            get => _fssReg;
            set => _fssReg = value;
        }

        /// <summary>
        /// Регистрационный номер в Пенсионном фонде
        /// </summary>
        public string PfrReg
        {
            get => _pfrReg;
            set => _pfrReg = value;
        }

        /// <summary>
        /// Имя руководителя
        /// </summary>
        public string FirstName
        {
            // This is the second manager name set, with its own backing fields. ManagerFirstname
            // and the other ManagerX properties are not changed by it.
            get => _firstName;
            set => _firstName = value;
        }

        /// <summary>
        /// Фамилия руководителя
        /// </summary>
        public string LastName
        {
            get => _lastName;
            set => _lastName = value;
        }

        /// <summary>
        /// Отчество руководителя
        /// </summary>
        public string MiddleName
        {
            get => _middleName;
            set => _middleName = value;
        }

        /// <summary>
        /// Имя руководителя в родительном падеже
        /// </summary>
        public string PadezhFirstName
        {
            get => _padezhFirstName;
            set => _padezhFirstName = value;
        }

        /// <summary>
        /// Фамилия руководителя в родительном падеже
        /// </summary>
        public string PadezhLastName
        {
            get => _padezhLastName;
            set => _padezhLastName = value;
        }

        /// <summary>
        /// Отчество руководителя в родительном падеже
        /// </summary>
        public string PadezhMiddleName
        {
            get => _padezhMiddleName;
            set => _padezhMiddleName = value;
        }

        /// <summary>
        /// Пол руководителя
        /// </summary>
        public int Sex
        {
            get => _sex;
            set => _sex = value;
        }

        /// <summary>
        /// СНИЛС Должника (ФЛ)
        /// </summary>
        public string Snils
        {
            get => _snils;
            set => _snils = value;
        }

        /// <summary>
        /// Серия Паспорта (ФЛ)
        /// </summary>
        public string PassportSeries { get; set; }

        /// <summary>
        /// НОмер паспорта
        /// </summary>
        public string PassportNumber { get; set; }

        /// <summary>
        /// Кем выдан
        /// </summary>
        public string PassportGiven { get; set; }

        /// <summary>
        /// Дата рождения (ФЛ)
        /// </summary>
        public string DateBirth { get; set; }

        /// <summary>
        /// Место рождения (ФЛ)
        /// </summary>
        public string PlaceBirth { get; set; }

        public string Email
        {
            get => _email;
            set => _email = value;
        }

        #endregion
    }
}
