/*
 * Carries one applicant record as a flat set of mutable properties: identifiers, name parts, sex,
 * tax and insurance numbers, postal and region data, birth and passport details, three JSON text
 * fields, and relationship, living-wage, age-notification and request-source values. No property
 * validates, converts or cross-checks another; each getter and setter only passes its backing
 * field through, and the fields are hidden from debugger views so each value shows once. Any
 * consistency between related values, such as Region and RegionId or the passport fields, is left
 * to the code that fills the object.
 */
using System;
using System.Diagnostics;
using System.Reflection.Emit;

namespace DebtorAddress
{
    class Debtor2
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Guid id;
        /// <summary>
        /// Id and DebtorId are non-nullable Guids, so they read as Guid.Empty until assigned, and
        /// nothing here keeps them distinct.
        /// </summary>
        public Guid Id
        {
            get { return id; }
            set { id = value; }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Guid debtorId;
        public Guid DebtorId
        {
            get { return debtorId; }
            set { debtorId = value; }
        }

        /// <summary>
        /// ID контакта
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Guid? contactId;
        /// <summary>
        /// Nullable, unlike Id and DebtorId, so an absent contact is null rather than Guid.Empty.
        /// </summary>
        public Guid? ContactId
        {
            get { return contactId; }
            set { contactId = value; }
        }

        /// <summary>
        /// Фамилия (обычно из ФИО заявителя)
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string lastname;
        /// <summary>
        /// The name parts are independent strings: none is required, trimmed or checked against the
        /// others.
        /// </summary>
        public string Lastname
        {
            get { return lastname; }
            set { lastname = value; }
        }

        /// <summary>
        /// Имя (обычно из ФИО заявителя)
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string firstname;
        public string Firstname
        {
            get { return firstname; }
            set { firstname = value; }
        }

        /// <summary>
        /// Отчество (обычно из ФИО заявителя)
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string middlename;
        public string Middlename
        {
            get { return middlename; }
            set { middlename = value; }
        }

        /// <summary>
        /// Пол заявителя
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool sex;
        /// <summary>
        /// A bool whose meaning is not documented here; check the code that sets it before assuming
        /// which value stands for which sex.
        /// </summary>
        public bool Sex
        {
            get { return sex; }
            set { sex = value; }
        }

        /// <summary>
        /// ИНН
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string inn;
        /// <summary>
        /// INN and SNILS are kept as raw strings with no format or checksum checks, so leading
        /// zeros are kept.
        /// </summary>
        public string INN
        {
            get { return inn; }
            set { inn = value; }
        }

        /// <summary>
        /// СНИЛС
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string snils;
        public string SNILS
        {
            get { return snils; }
            set { snils = value; }
        }

        /// <summary>
        /// Почтовый индекс
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string postIndex;
        public string PostIndex
        {
            get { return postIndex; }
            set { postIndex = value; }
        }

        /// <summary>
        /// Название региона
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string region;
        public string Region
        {
            get { return region; }
            set { region = value; }
        }

        /// <summary>
        /// Код региона
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int? regionId;
        /// <summary>
        /// Region holds the name and RegionId the code; they are set independently, so one can be
        /// filled while the other is null.
        /// </summary>
        public int? RegionId
        {
            get { return regionId; }
            set { regionId = value; }
        }

        /// <summary>
        /// Город
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string city;
        /// <summary>
        /// City is separate from AAddress; neither is derived from the other.
        /// </summary>
        public string City
        {
            get { return city; }
            set { city = value; }
        }

        /// <summary>
        /// Полный адрес
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string address;
        /// <summary>
        /// AAddress exposes the field address as one full-address string, not as the structured
        /// Addresses2.Address type.
        /// </summary>
        public string AAddress
        {
            get { return address; }
            set { address = value; }
        }

        /// <summary>
        /// Дата рождения заявителя
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DateTime? birthDate;
        /// <summary>
        /// Nullable, so an unknown birth date stays null instead of taking a default DateTime.
        /// </summary>
        public DateTime? BirthDate
        {
            get { return birthDate; }
            set { birthDate = value; }
        }

        /// <summary>
        /// Место рождения (согласно документу)
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string birthPlace;
        /// <summary>
        /// Free text, not split into address parts.
        /// </summary>
        public string BirthPlace
        {
            get { return birthPlace; }
            set { birthPlace = value; }
        }

        /// <summary>
        /// Серия паспорта
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string passportSerial;
        /// <summary>
        /// Series, number, issuer, issuer code and issue date are independent; the class does not
        /// require all or none of them.
        /// </summary>
        public string PassportSerial
        {
            get { return passportSerial; }
            set { passportSerial = value; }
        }

        /// <summary>
        /// Номер паспорта
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string passportNumber;
        public string PassportNumber
        {
            get { return passportNumber; }
            set { passportNumber = value; }
        }

        /// <summary>
        /// Кем выдан паспорт
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string passportGivenBy;
        public string PassportGivenBy
        {
            get { return passportGivenBy; }
            set { passportGivenBy = value; }
        }

        /// <summary>
        /// Код подразделения в паспорте
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string passportGivenByCode;
        /// <summary>
        /// Stored as a string, so any separators in the code are kept exactly as given.
        /// </summary>
        public string PassportGivenByCode
        {
            get { return passportGivenByCode; }
            set { passportGivenByCode = value; }
        }

        /// <summary>
        /// Дата выдачи паспорта
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DateTime? passportGivenDate;
        /// <summary>
        /// Nullable for the same reason as BirthDate: a missing issue date is null, not a default
        /// date.
        /// </summary>
        public DateTime? PassportGivenDate
        {
            get { return passportGivenDate; }
            set { passportGivenDate = value; }
        }

        /// <summary>
        /// Список подтверждающих документов
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string certificatesJson;
        /// <summary>
        /// Holds JSON as plain text that is neither parsed nor validated here, so malformed JSON
        /// only shows up in whichever code deserializes it.
        /// </summary>
        public string CertificatesJson
        {
            get { return certificatesJson; }
            set { certificatesJson = value; }
        }

        /// <summary>
        /// Список брака\расторжения брака
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string marriageContractsJson;
        /// <summary>
        /// Raw JSON text like CertificatesJson, null until set.
        /// </summary>
        public string MarriageContractsJson
        {
            get { return marriageContractsJson; }
            set { marriageContractsJson = value; }
        }

        /// <summary>
        /// Предыдущие данные - ФИО и док-т (для корректировок)
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string previousDataJson;
        /// <summary>
        /// Also raw JSON text; storing the earlier name and document as a string leaves their
        /// structure to the code that parses it.
        /// </summary>
        public string PreviousDataJson
        {
            get { return previousDataJson; }
            set { previousDataJson = value; }
        }

        /// <summary>
        /// Отношение к умершему
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private SourceRelationship relationship;
        public SourceRelationship Relationship
        {
            get { return relationship; }
            set { relationship = value; }
        }

        /// <summary>
        /// Является ли заявитель - нетрудоспособным иждивенцем на иждивении умершего
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool isDependent;
        /// <summary>
        /// IsDependent and IsHeir default to false and are independent flags; nothing here ties
        /// them to Relationship.
        /// </summary>
        public bool IsDependent
        {
            get { return isDependent; }
            set { isDependent = value; }
        }

        /// <summary>
        /// Состоит ли заявитель в наследниках первой очереди на момент обращения
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool isHeir;
        public bool IsHeir
        {
            get { return isHeir; }
            set { isHeir = value; }
        }

        /// <summary>
        /// Признак прожиточного минимума
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Addresses2.LivingWageLevel livingWageType;
        public Addresses2.LivingWageLevel LivingWageType
        {
            get { return livingWageType; }
            set { livingWageType = value; }
        }

        /// <summary>
        /// Причина, по которой выплата на заявителя не может осуществиться
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string noPayReason;
        /// <summary>
        /// Free-text reason rather than a code; this class does not link it to any flag such as
        /// IsHeir.
        /// </summary>
        public string NoPayReason
        {
            get { return noPayReason; }
            set { noPayReason = value; }
        }

        /// <summary>
        /// Требует регистрации отправки уведомления о достижении совершеннолетия
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Dependents.AgeNotifyMode reachAgeNotify;
        /// <summary>
        /// The type comes from the Dependents namespace and is fully qualified here, like
        /// LivingWageType from Addresses2.
        /// </summary>
        public Dependents.AgeNotifyMode ReachAgeNotify
        {
            get { return reachAgeNotify; }
            set { reachAgeNotify = value; }
        }

        /// <summary>
        /// Только для входящей организации: статус отправителя заявки: нотариус\военное_представительство\пфр
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private FoundationTypeSource? requestFoundationType = null;
        /// <summary>
        /// The explicit null initializer is the same as the default, so a record built without a
        /// request source keeps both this and RequestFoundationDate null; nothing ties the two
        /// together.
        /// </summary>
        public FoundationTypeSource? RequestFoundationType
        {
            get { return requestFoundationType; }
            set { requestFoundationType = value; }
        }

        /// <summary>
        /// Только для входящей организации: дата составления заявки
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DateTime? requestFoundationDate;
        public DateTime? RequestFoundationDate
        {
            get { return requestFoundationDate; }
            set { requestFoundationDate = value; }
        }
    }
}
