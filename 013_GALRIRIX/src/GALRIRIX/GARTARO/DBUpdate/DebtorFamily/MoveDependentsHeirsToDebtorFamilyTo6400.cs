/*
 * Moves dependent and heir data out of each debtor's JSON into rows of the DebtorFamily table
 * during the database update to 6.400. RunUpdate checks the version and builds an instance bound
 * to the given connection and transaction. Run pages through Deptor in key order, BATCH_SIZE rows
 * at a time. For each row with JSON, ProcessDebtorData deserializes a DebtStatement and turns its
 * dependents and heirs into DebtorFamilyMember objects, linking each to a Contact when INN and
 * name match. It inserts those rows and rewrites the debtor's JSON as a Debtor3 built from the
 * remaining fields. Every command shares one transaction, and failures surface as
 * DBUpdateException.
 */
using GARTARO.DBHelpers;
using log4net;
using Newtonsoft.Json;
using Addresses;
using Addresses2;
using Converters;
using Debtor;
using DebtorAddress;
using DebtorFinance;
using DebtorPassport;
using Dependents;
using Statements;
using Address = Addresses2.Address;
using Certificate = Addresses.Certificate;
using Dependent = Dependents.Dependent;
using FoundationInfo = DebtorPassport.FoundationInfo;
using IdentityDocument = DebtorPassport.IdentityDocument;
using Person = Addresses.Person;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace GALRIRIX.GARTARO.DBUpdate.DebtorFamily
{
    public class MoveDependentsHeirsToDebtorFamilyTo6400
    {
        // Версия 6.400 от 17.07.2017. Добавлен перенос данных об иждивенцах, наследниках в отдельную таблицу.
        public static void RunUpdate(Version versionDb, IDbConnection conn, IDbTransaction updateTrans)
        {
            // System.Version reports Build as -1 when the version was created from only major and
            // minor parts. So the migration runs only for a version of exactly 6.400 with no build
            // part; 6.400.0 or any later build skips it.
            if (versionDb.Major == 6 && versionDb.Minor == 400 && versionDb.Build < 0)
            {
                // The constructor stores the connection and transaction in fields. Every command
                // is created from those fields, not from the arguments Run also receives.
                MoveDependentsHeirsToDebtorFamilyTo6400 updater = new MoveDependentsHeirsToDebtorFamilyTo6400(conn, updateTrans);
                updater.Run(conn, updateTrans);
            }
        }

        /// <summary>
        /// Progress messages go to this logger at the start and end of Run.
        /// </summary>
        private ILog _log = LogManager.GetLogger(typeof(MoveDependentsHeirsToDebtorFamilyTo6400));
        /// <summary>
        /// Set once in the constructor. It chooses TOP versus LIMIT paging and Byte versus Int16
        /// for the enum-valued parameters.
        /// </summary>
        private bool _isMsAccess = false;
        private IDbConnection _conn = null;
        private IDbTransaction _tr = null;
        /// <summary>
        /// Maps an INN-plus-lowercased-names key to a contact id for the lifetime of this instance.
        /// Only successful lookups are stored, so a miss queries Contact again the next time.
        /// </summary>
        private Dictionary<string, Guid> _contactsCache = new Dictionary<string, Guid>();
        /// <summary>
        /// The type_id value the Contact lookup filters on.
        /// </summary>
        private readonly Guid _individualTypeId = new Guid("00000001-0000-0000-0000-000000000000");
        /// <summary>
        /// Page size for reading Deptor, so at most 30 debtor rows are held in memory at once.
        /// </summary>
        private const byte BATCH_SIZE = 30;

        public MoveDependentsHeirsToDebtorFamilyTo6400(IDbConnection conn, IDbTransaction tr)
        {
            this._conn = conn;
            this._tr = tr;
            _isMsAccess = DBCommandsHelper.IsMSAccess(conn);
        }

        private void Run(IDbConnection conn, IDbTransaction updateTrans)
        {
            _log.Info($"Начало переноса данных о иждивенцах и наследниках в отдельную таблицу БД на версию 6.400..");
            try
            {
                // Keyset paging: the first call (null) starts at the lowest id, and each later
                // call asks for ids greater than the last one already processed. This relies on
                // ORDER BY deptor_id and on the updates never changing deptor_id. With 65 debtors
                // the pages hold 30, 30 and 5 rows, and then an empty page ends the loop.
                List<DebtorInfo> dataList = GetDebtorData(null);
                while (dataList.Count > 0)
                {
                    foreach (var d in dataList)
                    {
                        ProcessDebtorData(d);
                    }
                    dataList = GetDebtorData(dataList.Last().DebtorId);
                }

                _log.Info($"Окончание переноса данных о иждивенцах и наследниках в отдельную таблицу БД на версию 6.400.");
            }
            catch (Exception ex)
            {
                // Errors from the inner methods, which may already be DBUpdateException, are
                // wrapped once more with this message.
                throw new DBUpdateException("Произошла ошибка при переносе данных о иждивенцах и наследниках в отдельную таблицу.", ex);
            }
        }

        // Получить список данных должников.
        // 'fromId' - первый идентификатор из выборки (оператор ">" - "больше чем").
        // Если 'fromId' не указан, заркзка начинается с первой записи.
        // В одной выборке отдается не более BATCH_SIZE записей.
        private List<DebtorInfo> GetDebtorData(Guid? fromId)
        {
            // On MS Access the query reads "SELECT TOP 30 deptor_id, json, sex, name FROM Deptor
            // WHERE deptor_id > @deptor_id ORDER BY deptor_id". Other engines get no TOP and end
            // with "LIMIT 30". The WHERE line is added only when fromId is given.
            var sbSql = new StringBuilder();
            sbSql.Append("SELECT ");
            if (_isMsAccess) sbSql.AppendFormat("TOP {0} ", BATCH_SIZE);
            sbSql.AppendLine("deptor_id, json, sex, name FROM Deptor ");
            if (fromId.HasValue) sbSql.AppendLine("WHERE deptor_id > @deptor_id ");
            sbSql.AppendLine("ORDER BY deptor_id ");
            if (!_isMsAccess) sbSql.AppendFormat("LIMIT {0}", BATCH_SIZE);

            var dataList = new List<DebtorInfo>();
            using (var cmd = CreateCommand(sbSql))
            {
                if (fromId.HasValue) AddParameterWithValue(cmd, "@deptor_id", DbType.Guid, fromId.Value);
                using (var reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        var debtorData = new DebtorInfo();
                        // Null columns fall back to these defaults. A null json becomes null, and
                        // ProcessDebtorData then skips that row without changes.
                        debtorData.DebtorId = ReadOrDefault(reader, "deptor_id", Guid.Empty);
                        debtorData.Json = ReadOrDefault<string>(reader, "json", null);
                        debtorData.Sex = ReadOrDefault(reader, "sex", false);
                        debtorData.Name = ReadOrDefault(reader, "name", string.Empty);
                        dataList.Add(debtorData);
                    }
                }
            }
            return dataList;
        }

        // Обработать запись с данными должника.
        private void ProcessDebtorData(DebtorInfo debtorData)
        {
            // Rows with empty JSON, or JSON that deserializes to null such as the literal null,
            // are left untouched and produce no family rows.
            if (string.IsNullOrEmpty(debtorData.Json)) return;
            var serializer = JsonConvert.DeserializeObject<DebtStatement>(debtorData.Json);
            if (serializer == null) return;

            // Получить данные о иждивенцах и наследниках.
            List<DebtorFamilyMember> familyMembers = BuildFamilyMembers(debtorData.DebtorId, serializer);

            // Сохранить запись с данными иждивенца или наследника.
            foreach (var member in familyMembers)
            {
                // Each member is inserted with its own command. A failing insert throws out of
                // this method before the debtor JSON is rewritten, so the JSON is changed only
                // after all of that debtor's inserts succeed.
                UpdateDebtorFamilyMember(member);
            }

            // Удалить данные об иждивенцах и наследниках из json.
            var debtorJson = ConvertDebtorJson(serializer);
            // The stored JSON is replaced by a Debtor3 object carrying only the fields
            // ConvertDebtorJson copies, which drops the dependents and heirs just moved to
            // DebtorFamily.
            debtorData.Json = JsonConvert.SerializeObject(debtorJson);

            // Обновить json должника 
            UpdateDebtorJson(debtorData);
        }

        // Получить список данных о супругах в БД 6.3.
        internal List<DebtorFamilyMember> ReadFamilyMembers(Guid debtorId)
        {
            // Reads every DebtorFamily row for one debtor and maps the columns back onto
            // DebtorFamilyMember objects. Certificates are decoded from certificates_json, and an
            // empty column gives an empty dictionary. Any failure is rethrown as
            // DBUpdateException.
            string sqlSelect = $@"
SELECT id, inn, snils, lastname, firstname, middlename, is_heir, certificates_json FROM DebtorFamily
WHERE debtor_id = @debtor_id";

            var spouses = new List<DebtorFamilyMember>();
            try
            {
                using (var cmd = CreateCommand(sqlSelect))
                {
                    AddParameterWithValue(cmd, "@debtor_id", DbType.Guid, debtorId);

                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var spouse = new DebtorFamilyMember();
                            spouse.Id = ReadOrDefault(reader, "id", Guid.Empty);
                            spouse.INN = ReadOrDefault<string>(reader, "inn", null);
                            spouse.SNILS = ReadOrDefault<string>(reader, "snils", null);
                            spouse.Lastname = ReadOrDefault<string>(reader, "lastname", null);
                            spouse.Firstname = ReadOrDefault<string>(reader, "firstname", null);
                            spouse.Middlename = ReadOrDefault<string>(reader, "middlename", null);
                            spouse.IsHeir = ReadOrDefault(reader, "is_heir", false);
                            string certifsJson = ReadOrDefault<string>(reader, "certificates_json", null);
                            spouse.Certificates = DeserializeSpouceCertificates(certifsJson) ?? new Dictionary<CertificateKind, Certificate>();
                            spouses.Add(spouse);
                        }
                    }
                }
                return spouses;
            }
            catch (Exception ex)
            {
                throw new DBUpdateException("Произошла ошибка при получении данных супругов 6.3", ex);
            }
        }

        // Сериализовать коллекцию словаря с данными о свидетельствах для таблицы DebtorFamily.
        private string SerializeSpouceCertificates(Dictionary<CertificateKind, Certificate> certificates)
        {
            // Enum keys are cast to byte so the JSON stores each certificate under its numeric
            // kind. For example, a kind with value 2 is written under key "2". The cast assumes
            // every CertificateKind value fits in a byte.
            var byteKeyed = new Dictionary<byte, Certificate>();
            foreach (var key in certificates.Keys) byteKeyed.Add((byte)key, certificates[key]);
            return JsonConvert.SerializeObject(byteKeyed);
        }

        // Десериализовать коллекцию словаря с данными о свидетельствах для таблицы DebtorFamily.
        private Dictionary<CertificateKind, Certificate> DeserializeSpouceCertificates(string certifsJson)
        {
            // Blank input gives an empty dictionary. Keys that are not defined CertificateKind
            // values are dropped, and if two keys map to the same kind only the first is kept.
            var dic = new Dictionary<CertificateKind, Certificate>();
            if (string.IsNullOrWhiteSpace(certifsJson)) return dic;
            var byteKeyed = JsonConvert.DeserializeObject<Dictionary<byte, Certificate>>(certifsJson);
            foreach (var key in byteKeyed.Keys)
            {
                if (Enum.IsDefined(typeof(CertificateKind), key))
                {
                    CertificateKind kind = (CertificateKind)key;
                    if (!dic.ContainsKey(kind))
                    {
                        dic.Add(kind, byteKeyed[key]);
                    }
                }
            }
            return dic;
        }

        // Получить список данных об иждивенцах и наследниках из json должника.
        internal List<DebtorFamilyMember> BuildFamilyMembers(Guid debtorId, DebtStatement debtorJson)
        {
            // A null statement yields an empty list. Otherwise dependents come first, then heirs,
            // and only after both are converted is a contact looked up for each member.
            if (debtorJson == null) return new List<DebtorFamilyMember>();
            var familyData = new List<DebtorFamilyMember>();

            foreach (var dJson in debtorJson.dependents)
            {
                var dep = ConvertDependentJsonToDebtorFamily(debtorId, dJson);
                familyData.Add(dep);
            }

            foreach (var hJson in debtorJson.heirs)
            {
                var heir = ConvertHeirJsonToDebtorFamily(debtorId, hJson);
                familyData.Add(heir);
            }

            // Подобрать Contact при возможности
            foreach (var f in familyData)
            {
                f.ContactId = GetContactIdByINNAndName(f.INN, f.Lastname, f.Firstname, f.Middlename);
            }
            return familyData;
        }

        // Найти Id записи в Contact для связывания с любой другой таблицей через поле contact_id, [.._contactsCache]
        protected virtual Guid? GetContactIdByINNAndName(string inn, string lastname, string firstname, string middlename)
        {
            // Without an INN, last name and first name no lookup is tried and the member keeps a
            // null contact. The key is the INN plus trimmed, lowercased names: inn "123", last "
            // Abc", first "Def", no middle name gives "123_abc_def".
            if (string.IsNullOrWhiteSpace(inn) || string.IsNullOrWhiteSpace(lastname) || string.IsNullOrWhiteSpace(firstname)) return null;
            var ln = lastname.Trim().ToLower();
            var fn = firstname.Trim().ToLower();
            var mn = !string.IsNullOrWhiteSpace(middlename) ? middlename.Trim().ToLower() : string.Empty;
            var key = new StringBuilder(inn + "_" + ln + "_" + fn);
            // This checks the raw middle name for emptiness while mn uses a whitespace check. A
            // middle name of only spaces therefore still appends "_" followed by an empty part to
            // the key.
            if (!string.IsNullOrEmpty(middlename)) key.AppendFormat("_{0}", mn);
            if (_contactsCache.ContainsKey(key.ToString()))
            {
                return _contactsCache[key.ToString()];
            }

            // All Contact rows with this type and INN are fetched, and names are compared in
            // memory after lowercasing. Database values are lowercased but not trimmed. A missing
            // middle name in the database reads as empty, so it matches a member without one.
            string sqlSelect = $@"
SELECT contact_id, lastname, firstname, middlename, type_id 
FROM Contact 
WHERE type_id = @type_id AND inn = @inn";

            try
            {
                using (var cmd = CreateCommand(sqlSelect))
                {
                    AddParameterWithValue(cmd, "@type_id", DbType.Guid, _individualTypeId);
                    AddParameterWithValue(cmd, "@inn", DbType.String, inn);
                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var c = new Person();
                            c.ContactId = ReadOrDefault(reader, "contact_id", Guid.Empty);
                            c.Lastname = ReadOrDefault(reader, "lastname", string.Empty).ToLower();
                            c.Firstname = ReadOrDefault(reader, "firstname", string.Empty).ToLower();
                            c.Middlename = ReadOrDefault(reader, "middlename", string.Empty).ToLower();
                            if (c.Lastname == ln && c.Firstname == fn && c.Middlename == mn)
                            {
                                // The first row whose three names match wins and is cached; later
                                // rows with the same INN and names are never read.
                                _contactsCache.Add(key.ToString(), c.ContactId);
                                return c.ContactId;
                            }
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                throw new DBUpdateException("Ошибка при поиске контрагента для связи с записью о супруге / иждивенце / наследнике.", ex);
            }
            // Reached when no row matches. The miss is not cached.
            return null;
        }

        // Сохранить данные иждивенца (наследника).
        private void UpdateDebtorFamilyMember(DebtorFamilyMember member)
        {
            // Inserts one DebtorFamily row per member, with the column list and the parameter list
            // in the same order.
            string sql = $@"
INSERT INTO DebtorFamily (
  id, debtor_id, contact_id, lastname, 
  firstname, middlename, sex, inn, 
  snils, post_index, region, region_id, 
  city, a_address, birth_date, birth_place, 
  passport_serial, passport_number, passport_given_by, passport_given_code, 
  passport_given_date, certificates_json, previous_data_json, relationship, 
  is_dependent, is_heir, living_wage_type, no_pay_reason, 
  reach_age_notify, request_foundation_type, request_foundation_date, marriage_contracts_json) 
VALUES (
  @id, @debtor_id, @contact_id, @lastname, 
  @firstname, @middlename, @sex, @inn, 
  @snils, @post_index, @region, @region_id, 
  @city, @a_address, @birth_date, @birth_place, 
  @passport_serial, @passport_number, @passport_given_by, @passport_given_code, 
  @passport_given_date, @certificates_json, @previous_data_json, @relationship, 
  @is_dependent, @is_heir, @living_wage_type, @no_pay_reason, 
  @reach_age_notify, @request_foundation_type, @request_foundation_date, @marriage_contracts_json)";

            try
            {
                using (var cmd = CreateCommand(sql))
                {
                    AddParameterWithValue(cmd, "@id", DbType.Guid, member.Id);
                    AddParameterWithValue(cmd, "@debtor_id", DbType.Guid, member.DebtorId);
                    AddParameterWithValue(cmd, "@contact_id", DbType.Guid, DbValue(member.ContactId));
                    // A blank last or first name is replaced by a fixed placeholder text before
                    // insertion, and the member object itself is changed too.
                    if (string.IsNullOrWhiteSpace(member.Lastname)) member.Lastname = "Не_указано";
                    // When a size is given, string values are trimmed and cut to that many
                    // characters by TrimWithSize before binding.
                    AddParameterWithValue(cmd, "@lastname", DbType.String, DbValue(member.Lastname), 50);
                    if (string.IsNullOrWhiteSpace(member.Firstname)) member.Firstname = "Не_указано";
                    AddParameterWithValue(cmd, "@firstname", DbType.String, DbValue(member.Firstname), 50);
                    AddParameterWithValue(cmd, "@middlename", DbType.String, DbValue(member.Middlename), 50);
                    AddParameterWithValue(cmd, "@sex", DbType.Boolean, member.Sex);
                    // Values longer than the size are cut. For example, a 13-character INN is
                    // stored as its first 12 characters.
                    AddParameterWithValue(cmd, "@inn", DbType.String, DbValue(member.INN), 12);
                    AddParameterWithValue(cmd, "@snils", DbType.String, DbValue(member.SNILS), 11);
                    AddParameterWithValue(cmd, "@post_index", DbType.String, DbValue(member.PostIndex), 6);
                    AddParameterWithValue(cmd, "@region", DbType.String, DbValue(member.Region), 255);
                    AddParameterWithValue(cmd, "@region_id", DbType.Int16, DbValue(member.RegionId));
                    AddParameterWithValue(cmd, "@city", DbType.String, DbValue(member.City), 100);
                    AddParameterWithValue(cmd, "@a_address", DbType.String, DbValue(member.AAddress), 255);
                    // Passport is read without a null check, and both converters likewise write
                    // into it without creating it, so it must already be set on a new
                    // DebtorFamilyMember.
                    AddParameterWithValue(cmd, "@birth_date", DbType.DateTime, DbValue(member.Passport.BirthDate));
                    AddParameterWithValue(cmd, "@birth_place", DbType.String, DbValue(member.Passport.BirthPlace), 255);
                    AddParameterWithValue(cmd, "@passport_serial", DbType.String, DbValue(member.Passport.Serial), 4);
                    AddParameterWithValue(cmd, "@passport_number", DbType.String, DbValue(member.Passport.Number), 6);
                    AddParameterWithValue(cmd, "@passport_given_by", DbType.String, DbValue(member.Passport.GivenBy), 255);
                    AddParameterWithValue(cmd, "@passport_given_code", DbType.String, DbValue(member.Passport.GivenCode), 7);
                    AddParameterWithValue(cmd, "@passport_given_date", DbType.DateTime, DbValue(member.Passport.GivenDate));
                    var certificatesJson = SerializeSpouceCertificates(member.Certificates);
                    AddParameterWithValue(cmd, "@certificates_json", DbType.String, DbValue(certificatesJson));
                    // PreviousData is serialized even when null, which stores the JSON text null
                    // rather than a database null.
                    var previousDataJson = JsonConvert.SerializeObject(member.PreviousData);
                    AddParameterWithValue(cmd, "@previous_data_json", DbType.String, DbValue(previousDataJson));
                    AddParameterWithValue(cmd, "@relationship", DbType.Int16, (short)member.Relationship);
                    AddParameterWithValue(cmd, "@is_dependent", DbType.Boolean, member.IsDependent);
                    AddParameterWithValue(cmd, "@is_heir", DbType.Boolean, member.IsHeir);
                    // Nullable enums are bound as their byte value, typed Byte for MS Access and
                    // Int16 otherwise. A missing value binds DBNull.
                    if (member.LivingWageType.HasValue) AddParameterWithValue(cmd, "@living_wage_type", _isMsAccess ? DbType.Byte : DbType.Int16, (byte)member.LivingWageType.Value); else AddParameterWithValue(cmd, "@living_wage_type", _isMsAccess ? DbType.Byte : DbType.Int16, DBNull.Value);
                    AddParameterWithValue(cmd, "@no_pay_reason", DbType.String, DbValue(member.NoPayReason), 255);
                    if (member.ReachAgeNotify.HasValue) AddParameterWithValue(cmd, "@reach_age_notify", _isMsAccess ? DbType.Byte : DbType.Int16, (byte)member.ReachAgeNotify.Value); else AddParameterWithValue(cmd, "@reach_age_notify", _isMsAccess ? DbType.Byte : DbType.Int16, DBNull.Value);
                    // RequestFoundation is read without a null check. The heir converter never
                    // assigns it, so heirs use whatever value the member was constructed with.
                    if (member.RequestFoundation.FoundationType.HasValue) AddParameterWithValue(cmd, "@request_foundation_type", _isMsAccess ? DbType.Byte : DbType.Int16, (byte)member.RequestFoundation.FoundationType.Value); else AddParameterWithValue(cmd, "@request_foundation_type", _isMsAccess ? DbType.Byte : DbType.Int16, DBNull.Value);
                    AddParameterWithValue(cmd, "@request_foundation_date", DbType.DateTime, DbValue(member.RequestFoundation.FoundationDate));
                    string marriageContractsJson = null;
                    // Unlike PreviousData, absent marriage contracts stay a null string instead of
                    // being serialized.
                    if (member.MarriageContracts != null) marriageContractsJson = JsonConvert.SerializeObject(member.MarriageContracts);
                    AddParameterWithValue(cmd, "@marriage_contracts_json", DbType.String, DbValue(marriageContractsJson));
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DBUpdateException("Ошибка при добавлении записи о иждивенце / наследнике.", ex);
            }
        }

        // Преобразовать 'Dependent' в 'DebtorFamilyMember'.
        private DebtorFamilyMember ConvertDependentJsonToDebtorFamily(Guid debtorId, Dependent dJson)
        {
            var dependentData = new DebtorFamilyMember();
            // Ids come from GenerateGuid, so a subclass can supply its own ids.
            dependentData.Id = GenerateGuid();
            dependentData.DebtorId = debtorId;
            dependentData.Lastname = dJson.LastName;
            dependentData.Firstname = dJson.FirstName;
            dependentData.Middlename = dJson.MiddleName;
            dependentData.Sex = dJson.Sex;
            dependentData.IsDependent = dJson.IsDependent;
            dependentData.INN = dJson.INN;
            // SNILS keeps digits only: "123-456-789 01" becomes "12345678901", which fits the
            // 11-character column.
            dependentData.SNILS = Digits(dJson.SNILS);
            if (dJson.Address != null)
            {
                dependentData.PostIndex = dJson.Address.PostIndex;
                dependentData.Region = dJson.Address.Subject;
                // A non-numeric region code becomes a null region id instead of failing.
                dependentData.RegionId = RegionId(dJson.Address.RegionCode);
                dependentData.City = dJson.Address.City;
                dependentData.AAddress = AddressString(dJson.Address);
            }
            if (dJson.Passport != null)
            {
                dependentData.Passport.Serial = dJson.Passport.Serial;
                dependentData.Passport.Number = dJson.Passport.Number;
                dependentData.Passport.GivenBy = dJson.Passport.GivenBy;
                dependentData.Passport.GivenCode = dJson.Passport.GivenCode;
                dependentData.Passport.GivenDate = dJson.Passport.GivenDate;
                // The dependent's own birth date string wins. The passport's birth date is used
                // only when that string is missing or unparseable.
                dependentData.Passport.BirthDate = Date(dJson.BirthDate);
                if (!dependentData.Passport.BirthDate.HasValue) dependentData.Passport.BirthDate = dJson.Passport.BirthDate;
                dependentData.Passport.BirthPlace = dJson.Passport.BirthPlace;
            }
            // Only birth and adoption certificates get a mapped kind and title, and only the
            // adoption title depends on the dependent's sex. Any other filled-in kind is still
            // added, with CertificateType left at its default.
            if (dJson.Certificate != null && dJson.Certificate.CertificateType != CertificateKind2.NotFillIn)
            {
                var c = new Certificate();
                IdentityDocument ci = dJson.Certificate;
                switch (ci.CertificateType)
                {
                    case CertificateKind2.BirthCertificate:
                        c.CertificateType = CertificateKind.BirthCertificate;
                        c.Name = Certificate.GetCertificateTitle(c.CertificateType, false);
                        break;
                    case CertificateKind2.AdoptionCertificate:
                        c.CertificateType = CertificateKind.AdoptionCertificate;
                        c.Name = Certificate.GetCertificateTitle(c.CertificateType, dJson.Sex);
                        break;
                }
                c.Serial = ci.Serial;
                c.Number = ci.Number;
                c.GivenBy = ci.GivenBy;
                dependentData.Certificates.Add(c.CertificateType, c);
            }
            // Any relationship other than Child is stored as UnknownDependent.
            dependentData.Relationship = (dJson.Relationship == SourceRelationship.Child) ? RelationshipType.Child : RelationshipType.UnknownDependent;
            // NoPay maps to Missing. Values not listed leave LivingWageType without a value, which
            // is later bound as DBNull.
            switch (dJson.LivingWageType)
            {
                case LivingWageLevel.Full: dependentData.LivingWageType = LivingWageCode.Full; break;
                case LivingWageLevel.Half: dependentData.LivingWageType = LivingWageCode.Half; break;
                case LivingWageLevel.NoPay: dependentData.LivingWageType = LivingWageCode.Missing; break;
            }
            dependentData.NoPayReason = dJson.NoPayReason;
            switch (dJson.NotificationReachAge)
            {
                case AgeNotifyMode.Age23: dependentData.ReachAgeNotify = AgeNotifyCode.Age23; break;
                case AgeNotifyMode.Age18: dependentData.ReachAgeNotify = AgeNotifyCode.Age18; break;
                case AgeNotifyMode.NoNotify: dependentData.ReachAgeNotify = AgeNotifyCode.NoNotify; break;
            }
            // When the statement has no request foundation, the member keeps the RequestFoundation
            // it was constructed with.
            if (dJson.RequestFoundation != null)
            {
                dependentData.RequestFoundation = new FoundationInfo();
                dependentData.RequestFoundation.FoundationDate = dJson.RequestFoundation.FoundationDate;
                if (dJson.RequestFoundation.FoundationType.HasValue)
                {
                    switch (dJson.RequestFoundation.FoundationType.Value)
                    {
                        case FoundationTypeSource.Solution:
                            dependentData.RequestFoundation.FoundationType = FoundationKind.Solution;
                            break;
                        case FoundationTypeSource.Definition:
                            dependentData.RequestFoundation.FoundationType = FoundationKind.Definition;
                            break;
                        case FoundationTypeSource.Aforemention:
                            dependentData.RequestFoundation.FoundationType = FoundationKind.Aforemention;
                            break;
                    }
                }
            }
            return dependentData;
        }

        // Преобразовать данные наследника в 'DebtorFamilyMember'.
        private DebtorFamilyMember ConvertHeirJsonToDebtorFamily(Guid debtorId, Addresses3.HeirRecord hJson)
        {
            var dependentData = new DebtorFamilyMember();
            dependentData.Id = GenerateGuid();
            dependentData.DebtorId = debtorId;
            dependentData.Lastname = hJson.LastName;
            dependentData.Firstname = hJson.FirstName;
            dependentData.Middlename = hJson.MiddleName;
            dependentData.Sex = hJson.IsMale;
            dependentData.INN = hJson.Inn;
            dependentData.SNILS = Digits(hJson.Snils);
            if (hJson.Address != null)
            {
                dependentData.PostIndex = hJson.Address.PostIndex;
                dependentData.Region = hJson.Address.Region;
                // Unlike dependents, the heir's region code is assigned directly without parsing.
                dependentData.RegionId = hJson.Address.RegionCode;
                dependentData.City = hJson.Address.City;
                dependentData.AAddress = hJson.Address.AAddress;
            }
            if (hJson.Passport != null)
            {
                dependentData.Passport.Serial = hJson.Passport.Serial;
                dependentData.Passport.Number = hJson.Passport.Number;
                dependentData.Passport.GivenBy = hJson.Passport.GivenBy;
                dependentData.Passport.GivenCode = hJson.Passport.GivenCode;
                // The heir passport's issue date is a string here and is parsed with Date, so
                // unparseable text becomes null.
                dependentData.Passport.GivenDate = Date(hJson.Passport.GivenDate);
                dependentData.Passport.BirthDate = Date(hJson.BirthDate);
                dependentData.Passport.BirthPlace = hJson.BirthPlace;
            }
            bool addCert = hJson.Certificate != null;
            if (addCert)
            {
                Addresses3.CertificateRecord hc = hJson.Certificate;
                // A certificate is kept when its series or number is non-empty, or when its issue
                // date parses. For example, empty series and number with date "x" is dropped,
                // while empty series with number "5" is kept.
                addCert = addCert && (!(string.IsNullOrEmpty(hc.Series) && string.IsNullOrEmpty(hc.Num)) || Date(hc.GivenDate).HasValue);
            }
            if (addCert)
            {
                Addresses3.CertificateRecord hc = hJson.Certificate;
                var c = new Certificate();
                // Heir documents are always stored under the ProvidedPassport kind, so each heir
                // has at most one certificate.
                c.CertificateType = CertificateKind.ProvidedPassport;
                c.Serial = hc.Series;
                c.Number = hc.Num;
                c.Date = Date(hc.GivenDate);
                c.Name = Certificate.GetCertificateTitle(CertificateKind.ProvidedPassport, false);
                dependentData.Certificates.Add(c.CertificateType, c);
            }
            // Heirs get IsHeir and the Heir relationship, while IsDependent keeps its default.
            dependentData.IsHeir = true;
            dependentData.Relationship = RelationshipType.Heir;
            return dependentData;
        }

        // Преобразовать 'DebtStatement' в тип json для сохранения в таблице Deptor.
        private Debtor3 ConvertDebtorJson(DebtStatement debtorJson)
        {
            // Builds a new Debtor3 from a fixed list of statement fields. Any field not copied
            // here, including the dependents and heirs, is absent from the JSON written back.
            var debtorData = new Debtor3();
            debtorData.months = debtorJson.months;
            debtorData.incomeSum = debtorJson.incomeSum;
            debtorData.reasonIncomesExpenses = debtorJson.reasonIncomesExpenses;
            debtorData.unemployed = debtorJson.unemployed;
            debtorData.medicationSum = debtorJson.medicationSum;
            debtorData.reasonMedicationExpenses = debtorJson.reasonMedicationExpenses;
            debtorData.alimonySum = debtorJson.alimonySum;
            debtorData.reasonAlimonyExpenses = debtorJson.reasonAlimonyExpenses;
            debtorData.otherSum = debtorJson.otherSum;
            debtorData.reasonOtherExpenses = debtorJson.reasonOtherExpenses;
            debtorData.widower = debtorJson.widower;
            debtorData.reasonWidower = debtorJson.reasonWidower;
            debtorData.deceased = debtorJson.deceased;
            debtorData.incomes = debtorJson.incomes;
            debtorData.pName = debtorJson.pName;
            return debtorData;
        }

        // Обновить json с данными должника.
        private void UpdateDebtorJson(DebtorInfo debtorData)
        {
            // Rewrites the debtor's JSON in the shared transaction. No size is passed, so the JSON
            // is bound untrimmed and at full length.
            string sqlUpdate = $@"
UPDATE Deptor 
SET json = @json 
WHERE deptor_id = @deptor_id";

            try
            {
                using (IDbCommand cmd = CreateCommand(sqlUpdate))
                {
                    AddParameterWithValue(cmd, "@json", DbType.String, debtorData.Json);
                    AddParameterWithValue(cmd, "@deptor_id", DbType.Guid, debtorData.DebtorId);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DBUpdateException($"Ошибка при сохранении данных должника (deptor_id = {debtorData.DebtorId}).", ex);
            }
        }

        /// <summary>
        /// Virtual, so a subclass can control the ids given to new DebtorFamily rows.
        /// </summary>
        protected virtual Guid GenerateGuid()
        {
            return Guid.NewGuid();
        }
        /// <summary>
        /// Parses with DateTime.TryParse under the current culture. Empty or unparseable text
        /// returns null instead of throwing.
        /// </summary>
        private DateTime? Date(string dateStr)
        {
            DateTime d = DateTime.MinValue;
            if (!string.IsNullOrEmpty(dateStr) && DateTime.TryParse(dateStr, out d)) return d;
            return null;
        }
        /// <summary>
        /// "77" gives 77, while empty or non-numeric text such as "7a" gives null.
        /// </summary>
        private int? RegionId(string regionCode)
        {
            int i = 0;
            if (!string.IsNullOrEmpty(regionCode) && int.TryParse(regionCode, out i)) return i;
            return null;
        }

        /// <summary>
        /// Joins the non-blank street-level parts with ", ". For example, street "Main", house "5",
        /// building null and office "" give "Main, 5".
        /// </summary>
        private string AddressString(Address address)
        {
            if (address == null) return null;
            var s = new List<string>();
            s.Add(address.Street);
            s.Add(address.House);
            s.Add(address.Building);
            s.Add(address.Housing);
            s.Add(address.Office);
            return string.Join(", ", s.Where(x => !string.IsNullOrWhiteSpace(x)));
        }
        /// <summary>
        /// Strips every non-digit character. Null stays null, and text with no digits becomes an
        /// empty string.
        /// </summary>
        private string Digits(string s)
        {
            if (s == null) return null;
            return Regex.Replace(s, @"[^\d]", "");
        }

        IDbCommand CreateCommand(StringBuilder sql)
        {
            return CreateCommand(sql.ToString());
        }
        /// <summary>
        /// Every command uses the stored connection and the caller's transaction, so all inserts
        /// and updates of this migration belong to that one transaction.
        /// </summary>
        IDbCommand CreateCommand(string sql)
        {
            IDbCommand command = _conn.CreateCommand();
            command.CommandText = sql;
            command.Transaction = _tr;
            return command;
        }
        /// <summary>
        /// Only string values with a positive size are trimmed and cut. Other values, including
        /// what DbValue returns for null, pass through unchanged.
        /// </summary>
        void AddParameterWithValue(IDbCommand cmd, string name, DbType type, object value, int size = 0)
        {
            if (value is string && size > 0) value = TrimWithSize(value.ToString(), size);
            DBCommandsHelper.AddParameterWithValue(cmd, name, type, value);
        }
        /// <summary>
        /// Leading and trailing whitespace is removed first, then the text is cut. For example, "
        /// abc  " with size 2 gives "ab", and with size 10 gives "abc". Null is returned as is.
        /// </summary>
        string TrimWithSize(string s, int size)
        {
            if (s == null) return s;
            var trimmed = s.Trim();
            if (trimmed.Length < size) return s.Trim();
            else return trimmed.Substring(0, size);
        }
        /// <summary>
        /// Delegates to DBCommandsHelper.DbValue. Every nullable insert parameter goes through this
        /// call.
        /// </summary>
        public object DbValue(object value)
        {
            return DBCommandsHelper.DbValue(value);
        }
        /// <summary>
        /// Delegates to DBCommandsHelper. The default each caller passes decides what it gets when
        /// a column yields no value.
        /// </summary>
        T ReadOrDefault<T>(IDataReader reader, string field, T defaultValue = default(T))
        {
            return DBCommandsHelper.ReadOrDefault<T>(reader, field, defaultValue);
        }
    }
}
