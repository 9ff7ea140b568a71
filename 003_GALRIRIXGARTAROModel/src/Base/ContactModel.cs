/*
 * Holds one contact record as a mutable set of values: names and sex, two address groups, phones,
 * tax and registration codes, bank details, passport data and several identifiers. Each public
 * property reads and writes its own private field with no validation, conversion or side effect,
 * so null, empty or malformed strings are stored as given. No property depends on another, and the
 * class imposes no order of assignment. A new instance starts with null strings, zero for Sex and
 * default Guids.
 */
using System;

namespace GALRIRIX.GARTARO.Model.Base
{
    public class ContactModel
    {
        #region FIELDS

        /// <summary>
        /// The two identifiers are Guids, whereas SyncId and AccountContactId below are strings, so
        /// any code comparing them must convert explicitly.
        /// </summary>
        private Guid _contactId;
        private Guid _typeId;
        private string _firstname;
        private string _lastname;
        private string _middlename;
        /// <summary>
        /// Sex is a bare integer with no range enforced here. Its meaning is left to the code that
        /// sets and reads it.
        /// </summary>
        private int _sex;
        private string _postindex;
        /// <summary>
        /// This first address group parallels the second group, whose names end in 2, further down.
        /// The class keeps the two groups separate and never copies one into the other.
        /// </summary>
        private string _region1;
        private string _city;
        private string _aaddress;
        private string _phoneCode;
        private string _phone;
        private string _celphone;
        private string _fax;
        private string _description;
        private string _inn;
        private string _kpp;
        private string _bankName;
        private string _bankBik;
        private string _bankKorrschet;
        private string _bankSchet;
        /// <summary>
        /// Flags such as this one and BankIsStructured are stored as strings rather than booleans,
        /// so callers must agree on which text counts as true.
        /// </summary>
        private string _isAccredited;
        private string _ogrn;
        private string _author;

        /// <summary>
        /// These bank and sync fields sit outside the grouped block above, yet they are backed and
        /// exposed exactly like the others.
        /// </summary>
        private string _bankbranchname;
        private string _banklicschet;
        private string _bankIsStructured;
        private string _bankRequisites;
        private string _syncId;

        private string _postindex2;
        private string _region2;
        private string _city2;
        private string _aaddress2;

        private string _email;
        /// <summary>
        /// Passport details are split into separate strings with no combined form. PassportId is
        /// held independently of series and number.
        /// </summary>
        private string _passportId;
        private string _passportSeries;
        private string _passportNumber;
        private string _passportGiven;
        private string _accountContactId;
        private string _director;

        #endregion

        #region PROPERTIES

        /// <summary>
        /// Every property below is a pass-through: the getter returns the field and the setter
        /// overwrites it, with no trimming, checking or change notification.
        /// </summary>
        public Guid ContactId
        {
            get => _contactId;
            set => _contactId = value;
        }

        public Guid TypeId
        {
            get => _typeId;
            set => _typeId = value;
        }

        public string Firstname
        {
            get => _firstname;
            set => _firstname = value;
        }

        public string Lastname
        {
            get => _lastname;
            set => _lastname = value;
        }

        public string Middlename
        {
            get => _middlename;
            set => _middlename = value;
        }

        public int Sex
        {
            get => _sex;
            set => _sex = value;
        }

        public string PostIndex
        {
            get => _postindex;
            set => _postindex = value;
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

        public string Celphone
        {
            get => _celphone;
            set => _celphone = value;
        }

        public string Fax
        {
            get => _fax;
            set => _fax = value;
        }

        public string Description
        {
            get => _description;
            set => _description = value;
        }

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

        public string BankName
        {
            get => _bankName;
            set => _bankName = value;
        }

        public string BankBik
        {
            get => _bankBik;
            set => _bankBik = value;
        }

        public string BankKorrschet
        {
            get => _bankKorrschet;
            set => _bankKorrschet = value;
        }

        public string BankSchet
        {
            get => _bankSchet;
            set => _bankSchet = value;
        }

        public string IsAccredited
        {
            get => _isAccredited;
            set => _isAccredited = value;
        }

        public string Ogrn
        {
            get => _ogrn;
            set => _ogrn = value;
        }

        public string Author
        {
            get => _author;
            set => _author = value;
        }

        #endregion

        /// <summary>
        /// These properties lie after the PROPERTIES region closes but behave the same way as those
        /// inside it.
        /// </summary>
        public string BankBranchName
        {
            get => _bankbranchname;
            set => _bankbranchname = value;
        }

        public string BankLicschet
        {
            get => _banklicschet;
            set => _banklicschet = value;
        }

        public string BankIsStructured
        {
            get => _bankIsStructured;
            set => _bankIsStructured = value;
        }

        public string BankRequisites
        {
            get => _bankRequisites;
            set => _bankRequisites = value;
        }

        public string SyncId
        {
            get => _syncId;
            set => _syncId = value;
        }

        public string PostIndex2
        {
            get => _postindex2;
            set => _postindex2 = value;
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

        public string Email
        {
            get => _email;
            set => _email = value;
        }

        public string PassportId
        {
            get => _passportId;
            set => _passportId = value;
        }

        public string PassportSeries
        {
            get => _passportSeries;
            set => _passportSeries = value;
        }

        public string PassportNumber
        {
            get => _passportNumber;
            set => _passportNumber = value;
        }

        public string PassportGiven
        {
            get => _passportGiven;
            set => _passportGiven = value;
        }

        /// <summary>
        /// Holds an identifier as text, unlike the Guid ContactId, so nothing here checks that it
        /// is a well-formed identifier.
        /// </summary>
        public string AccountContactId
        {
            get => _accountContactId;
            set => _accountContactId = value;
        }

        public string Director
        {
            get => _director;
            set => _director = value;
        }
    }
}
