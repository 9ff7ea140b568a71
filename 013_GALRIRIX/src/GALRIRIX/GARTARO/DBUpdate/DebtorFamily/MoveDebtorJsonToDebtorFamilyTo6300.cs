using GARTARO.DBHelpers;
using Addresses3;
using Converters;
using Debtor;
using DebtorAddress;
using DebtorFinance;
using DebtorPassport;
using Dependents;
using Dependent = Debtor.Dependent;
using RelationshipType = Addresses2.RelationshipType;
using log4net;
using Newtonsoft.Json;
using GALRIRIX.GARTARO.DBUpdate.DebtorFamily.To6300Models;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace GALRIRIX.GARTARO.DBUpdate.DebtorFamily
{
    /// <summary>
    /// Класс переноса данных о супругах и иждивенцах из json в отдельную таблицу для версии БД 6.300.
    /// </summary>
    public class MoveDebtorJsonToDebtorFamilyTo6300 : IDisposable
    {
        #region Поля

        /// <summary>
        /// Флаг использования СУБД MS Access или PostgreSQL.
        /// </summary>
        bool _IsMSAccess = false;

        /// <summary>
        /// Подключение к БД Postgre SQL.
        /// </summary>
        private IDbConnection _conn = null;

        /// <summary>
        /// Текущая транзакция БД Postgre SQL.
        /// </summary>
        private IDbTransaction _tr = null;

        /// <summary>
        /// Словарь контрагентов и их уникальных идентификаторов (id).
        /// </summary>
        private Dictionary<string, Guid> _contactsIds = new Dictionary<string, Guid>();

        /// <summary>
        /// Идентификатор контрагента с типом "Физическое лицо".
        /// </summary>
        private readonly Guid _physicalPersonotypeId = new Guid("00000001-0000-0000-0000-000000000000");
        
        /// <summary>
        /// Количество записей, требуемых для чтения из БД Postgre SQL одним запросом.
        /// </summary>
        private const byte _batchSize = 30;

        /// <summary>
        /// Логгер.
        /// </summary>
        private ILog _logger = LogManager.GetLogger(typeof(MoveDebtorJsonToDebtorFamilyTo6300));

        /// <summary>
        /// Действие, вызываемое при наличии ошибок в записях о супругах и иждивенцах должников.
        /// </summary>
        private Action<string> _onUpdateErrorMessage = null;

        /// <summary>
        /// Названия процедур, адреса супругов на которых были получены в старом формате и были преобразованы в новый формат.
        /// </summary>
        private List<string> _PName = new List<string>();

        /// <summary>
        /// Наименования должников, имя или фамилия супруга у которых были изменены на 'Не_указано'.
        /// </summary>
        private List<string> _debtorNames = new List<string>();

        #endregion Поля

        #region Конструкторы, методы

        /// <summary>
        /// Конструктор.
        /// </summary>
        /// <param name="conn">Подключение к БД Postgre SQL.</param>
        /// <param name="tr">Текущая транзакция БД Postgre SQL.</param>
        /// <param name="onUpdateErrorMessage">Действие, вызываемое при наличии ошибок в записях о супругах и иждивенцах должников.</param>
        public MoveDebtorJsonToDebtorFamilyTo6300(IDbConnection conn, IDbTransaction tr, Action<string> onUpdateErrorMessage = null)
        {
            _conn = conn;
            _tr = tr;
            _IsMSAccess = DBCommandsHelper.IsMSAccess(conn);
            _onUpdateErrorMessage = onUpdateErrorMessage;
        }

        /// <summary>
        /// Запускает перенос данных о супругах и иждивенцах из json в отдельную таблицу для версии БД 6.300.
        /// </summary>
        /// <param name="versionDb">Номер текущей версии БД.</param>
        /// <param name="conn">Подключение к БД Postgre SQL.</param>
        /// <param name="updateTrans">Текущая транзакция БД Postgre SQL.</param>
        /// <param name="onUpdateErrorMessage">Действие, вызываемое при наличии ошибок в записях о супругах и иждивенцах должников.</param>
        public static void RunUpdate(Version versionDb, IDbConnection conn, IDbTransaction updateTrans, Action<string> onUpdateErrorMessage = null)
        {
            // Runs only when the stored version is exactly 6.300 with no build part. A Version
            // built from two components reports Build as -1, so "6.300" qualifies, while "6.300.0"
            // or any later build is skipped. That keeps the migration from running twice.
            if (versionDb.Major == 6 && versionDb.Minor == 300 && versionDb.Build < 0)
            {
                var upd = new MoveDebtorJsonToDebtorFamilyTo6300(conn, updateTrans, onUpdateErrorMessage);
                // Disposing only drops the error callback. The connection and transaction stay
                // owned by the caller, who commits or rolls back.
                using (upd)
                {
                    upd.Update(conn, updateTrans);
                }
            }
        }

        /// <summary>
        /// Осуществляет перенос данных о супругах и иждивенцах из json в отдельную таблицу для версии БД 6.300.
        /// </summary>
        /// <param name="conn">Подключение к БД Postgre SQL.</param>
        /// <param name="tr">Текущая транзакция БД Postgre SQL.</param>
        public void Update(IDbConnection conn, IDbTransaction tr)
        {
            _logger.Info("Начало переноса данных о супругах и иждивенцах в отдельную таблицу БД на версию 6.300..");

            try
            {
                // Получаем данные и обрабатываем их порционно.
                var sorceData = GetData(null);
                while (sorceData.Count > 0)
                {
                    foreach (var data in sorceData)
                    {
                        MoveDebtorDataToDebtorFamily(data);
                    }
                    // Relies on GetData returning rows ordered by deptor_id. Without that order,
                    // using Last() as the next starting key would skip debtors.
                    sorceData = GetData(sorceData.Last().DebtorId);
                }

                // Формируем сообщения об ошибке, возникающей при наличии должников, имя и/или фамилия супругов которых заполнены текстом 'Не_указано'.
                if (_debtorNames.Count > 0)
                {
                    var messageBuilder = new StringBuilder();
                    messageBuilder.Append("В версии 6.3.0.0 поля Фамилия и Имя супруга стали обязательными, ");
                    messageBuilder.Append("поэтому у нижеперечисленных должников были заполнены Имя и/или Фамилия супруга текстом Не_указано, ");
                    messageBuilder.AppendLine("проверьте и измените данные если необходимо.");
                    messageBuilder.AppendLine("Список должников:");

                    for (int i = 0; i < _debtorNames.Count; i++)
                    {
                        var name = _debtorNames[i];
                        // Every entry ends with ';' except the last one, which ends with '.'. For
                        // three names the endings are ';', ';', '.'.
                        var ch = i + 1 < _debtorNames.Count ? ';' : '.';
                        messageBuilder.AppendFormat("  - {0}{1}", name, ch).AppendLine();
                    }

                    _onUpdateErrorMessage?.Invoke(messageBuilder.ToString());
                }

                // Формируем сообщения об ошибке при наличии должников и адресов их супругов в старом формате.
                if (_PName.Count > 0)
                {
                    // Sends an empty message between the two reports, but only when both of them
                    // are emitted.
                    if (_debtorNames.Count > 0) _onUpdateErrorMessage?.Invoke(string.Empty);
                    var messageBuilder = new StringBuilder();
                    messageBuilder.Append("При переносе данных супругов были найдены процедуры, где адреса супругов хранились в старом формате. ");
                    messageBuilder.Append("Эти адреса были преобразованы к новому формату. ");
                    messageBuilder.AppendLine("Проверьте корректность адресов и других данных в свойствах должника по ниже перечисленным процедурам, на вкладке Данные ФЛ. ");
                    messageBuilder.AppendLine("Список процедур:");

                    for (int i = 0; i < _PName.Count; i++)
                    {
                        string info = _PName[i];
                        var ch = i + 1 < _PName.Count ? ';' : '.';
                        messageBuilder.AppendFormat("  - {0}{1}", info, ch).AppendLine();
                    }

                    _onUpdateErrorMessage?.Invoke(messageBuilder.ToString());
                }

                _logger.Info("Окончание переноса данных о супругах и иждивенцах в отдельную таблицу БД на версию 6.300.");
            }
            catch(Exception ex) 
            {
                // Any failure inside the migration is wrapped in DBUpdateException and rethrown,
                // so the caller's transaction can be rolled back. Nothing is caught and skipped
                // per debtor.
                throw new DBUpdateException("Произошла ошибка при переносе данных о супругах и иждивенцах в отдельную таблицу.", ex);
            }
        }

        /// <summary>
        /// Получает информация о супругах из БД Postgre SQL.
        /// </summary>
        /// <param name="id">Идентификатор, с которым будут получены записи о должниках.</param>
        /// <returns>Данные о супругах и иждивенцах.</returns>
        private List<DebtorProfile> GetData(Guid? id)
        {
            // Формируем запрос на получение данных из БД.
            var query = new StringBuilder();
            // The query text differs by engine: MS Access limits the row count with TOP placed
            // after SELECT, while PostgreSQL uses LIMIT at the end. Both return at most _batchSize
            // (30) rows.
            query.Append("SELECT ");
            if (_IsMSAccess) query.AppendFormat("TOP {0} ", _batchSize);
            query.AppendLine("deptor_id, json, sex, name FROM Deptor ");
            // With a null id the first batch is returned. Otherwise only debtors whose key is
            // greater than id are returned.
            if (id != null) query.AppendLine("WHERE deptor_id > @deptor_id ");
            query.AppendLine("ORDER BY deptor_id ");
            if (!_IsMSAccess) query.AppendFormat("LIMIT {0}", _batchSize);

            var result = new List<DebtorProfile>();
            using (var cmd = GetCommand(query))
            { 
                // Установки параметра: deptor_id.
                if (id != null) AddParameterWithValue(cmd, "@deptor_id", DbType.Guid, id.Value);

                using (var reader = cmd.ExecuteReader())
                {
                    // Получаем необходимые поля из БД.
                    while (reader.Read())
                    {
                        var model = new DebtorProfile();
                        model.DebtorId = ReadOrDefault<Guid>(reader, "deptor_id");
                        model.Json = ReadOrDefault<string>(reader, "json");
                        model.Sex = ReadOrDefault<bool>(reader, "sex");
                        // Name defaults to an empty string so it can be concatenated into log and
                        // report text without null checks.
                        model.Name = ReadOrDefault<string>(reader, "name", string.Empty);

                        result.Add(model);
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Обрабатывает данные о супругах и иждивенцах, перенося в таблицу DebtorFamily.
        /// </summary>
        /// <param name="data">Данные о супругах и иждивенцах.</param>
        private void MoveDebtorDataToDebtorFamily(DebtorProfile data)
        {
            // Конвертируем json в объект, при возникновении ошибки пытаемся обработать устаревшие данные.
            DebtorData2 jsonModel = null;
            // A null or empty json leaves jsonModel null. The debtor then gets a default
            // FinancialInfo and no DebtorFamily rows.
            if (!string.IsNullOrEmpty(data.Json))
            {
                try
                {
                    jsonModel = JsonConvert.DeserializeObject<DebtorData2>(data.Json);
                }
                catch(Exception ex) 
                {
                    try
                    {
                        // Fallback for json whose spouse addresses are stored in the legacy shape,
                        // which the normal deserializer rejects.
                        jsonModel = LegacyAddressConverter.ConvertToSpouseDebtorInfoModel(data.Json);
                        // A procedure name is needed only for the user report. When the lookup
                        // returns nothing, the conversion is still logged but the debtor is left
                        // out of _PName.
                        var infoPName = GetInfoOfManagerProcedure(data);
                        if(infoPName != null)
                        {
                            var sb = new StringBuilder();
                            sb.Append("По процедуре " + infoPName + " данные об адресах супругов хранились в старом формате. ");
                            sb.Append("Для дальнейшей работы программы эти данные были преобразованы в новый формат. ");
                            sb.Append("Необходимо проверить корректность данных в свойствах должника, на вкладке 'Данные ФЛ' по процедуре " + infoPName + ". ");
                            sb.Append(string.Format("(ИД должника: {0}, Наименование процедуры: {1})", data.DebtorId, infoPName));
                            _logger.Warn(sb);
                            _PName.Add(infoPName);
                        }
                        else
                        {
                            var sb = new StringBuilder();
                            sb.Append("По должнику " + data.Name + " данные об адресах супругов хранились в старом формате. ");
                            sb.Append("Для дальнейшей работы программы эти данные были преобразованы в новый формат. ");
                            sb.Append(string.Format("(ИД должника: {0}, Наименование процедуры: {1})", data.DebtorId, data.Name));
                            _logger.Warn(sb.ToString());
                        }
                    }
                    catch(Exception ex2)
                    {
                        _logger.Error($"Произошла ошибка при загрузке данных ФЛ из-за некорректного формата адреса (ИД: {data.DebtorId}, Наименование: {data.Name}).", ex2);
                        // If the legacy conversion also fails, the rethrown exception wraps the
                        // original deserialization error (ex). The legacy error (ex2) only reaches
                        // the log. The whole update then aborts.
                        throw new Exception("Произошла ошибка при загрузке данных ФЛ из-за некорректного формата адреса.", ex);
                    }
                }
            }

            if (jsonModel != null)
            {
                // Конвертируем данные о супругах и иждивенцах в модели, сохраняемые в таблице DebtorFamily.
                var debtorFamilies = ConvertToDebtorFamilyFromSpouse(data, jsonModel);

                // Конвертируем модели таблицы DebtorFamily в модели для сохранения в БД.
                var debtorFamilyDbModels = ConvertToDebtorFamilyDbModel(debtorFamilies);

                // Сохраняем модели в таблице DebtorFamily.
                foreach (var debtorFamilyDbModel in debtorFamilyDbModels)
                {
                    // Runs before saving, because the save substitutes "Не_указано" for blank
                    // names. A debtor with several unnamed spouses is added once per spouse.
                    if (string.IsNullOrWhiteSpace(debtorFamilyDbModel.Lastname) || string.IsNullOrWhiteSpace(debtorFamilyDbModel.Firstname))
                    {
                        _logger.WarnFormat("В данных супруга по должнику (ИД: {0}, Наименование: {1}) имя и/или фамилия супруга не были указаны, поэтому имя и/или фамилия супруга были изменены на 'Не_Указано'.", data.DebtorId, data.Name);
                        _debtorNames.Add(data.Name);
                    }

                    SaveDebtorFamilyDbModel(debtorFamilyDbModel);
                }
                
                // Конвертируем данные в новый тип json для таблицы Debtor.
                var spouseModel = ConvertToSpouseDebtorInfoModel(jsonModel);
                // The Debtor json is rewritten without the spouses, which now live in
                // DebtorFamily. Dependants are carried over in the new format by
                // ConvertToSpouseDebtorInfoModel.
                data.Json = JsonConvert.SerializeObject(spouseModel);
            }
            else
            {
                // Генерируем json с пустыми значениями.
                data.Json = JsonConvert.SerializeObject(new FinancialInfo());
            }

            // Сохраняем обновлённые данные в таблице Debtor.
            SaveDebtor(data);
        }

        /// <summary>
        /// Конвертирует данные о супругах и иждивенцах в модели, сохраняемые в таблице DebtorFamily.
        /// </summary>
        /// <param name="data">Данные о супругах и иждивенцах.</param>
        /// <param name="jsonModel">Модель конвертированных данных json из таблицы Debtor.</param>
        /// <returns>Модели, сохраняемые в таблице DebtorFamily.</returns>
        internal List<DebtorFamilyModel> ConvertToDebtorFamilyFromSpouse(DebtorProfile data, DebtorData2 jsonModel)
        {
            // Если модель конвертированных данных json из таблицы Debtor пуста, возвращем пустой лист.
            if (jsonModel == null) 
                return new List<DebtorFamilyModel>();

            // One DebtorFamily row is produced per spouse entry, in json order.
            var debtorFamilies = new List<DebtorFamilyModel>();

            // Конвертирование данных о супругах.
            foreach (var spouse in jsonModel.spouses)
            {
                var debtorFamily = ConvertToDebtorFamilyFromSpouse(data, spouse);
                debtorFamilies.Add(debtorFamily);
            }

            // Для каждой записи о супруге по ИНН и ФИО ищем контрагента из таблицы Contact и связываем их
            foreach (var item in debtorFamilies)
            {
                // Contacts are linked only after all spouses have been converted. ContactId stays
                // null when INN, last name or first name is blank, or when no Contact matches.
                item.ContactId = GetContactIdByINNAndName(item.INN, item.Lastname, item.Firstname, item.Middlename);
            }

            return debtorFamilies;
        }

        /// <summary>
        /// Конвертирует данные о супругах в модели, сохраняемые в таблице DebtorFamily.
        /// </summary>
        /// <param name="data">Данные о супругах и иждивенцах.</param>
        /// <param name="spouse">Данные о супругах.</param>
        /// <returns>Модели, сохраняемые в таблице DebtorFamily.</returns>
        private DebtorFamilyModel ConvertToDebtorFamilyFromSpouse(DebtorProfile data, Spouse spouse)
        {
            var model = new DebtorFamilyModel();

            // New id for every run. GenerateGuid is virtual so the id source can be replaced.
            model.Id = GenerateGuid();
            model.DebtorId = data.DebtorId;

            model.Lastname = spouse.LastName;
            model.Firstname = spouse.FirstName;
            model.Middlename = spouse.MiddleName;

            // The spouse's sex is always set to the opposite of the debtor's sex flag. It is not
            // read from the json.
            model.Sex = !data.Sex;
            model.INN = spouse.INN;
            // SNILS keeps digits only. For example, "123-456-789 01" becomes "12345678901", which
            // fits the 11-character column.
            model.SNILS = RemoveNotNumber(spouse.SNILS);

            if (spouse.Address != null)
            {
                model.PostIndex = spouse.Address.PostIndex;
                model.Region = spouse.Address.Region;
                model.RegionId = spouse.Address.RegionCode;
                model.City = spouse.Address.City;
                model.AAddress = spouse.Address.AAddress;
            }

            if (spouse.Passport != null)
            {
                model.Passport.Serial = spouse.Passport.Series;
                model.Passport.Number = spouse.Passport.Number;
                model.Passport.GivenBy = spouse.Passport.Given;
                model.Passport.GivenCode = spouse.Passport.Code;
                // Passport dates that are empty or fail to parse become null instead of failing
                // the migration.
                model.Passport.GivenDate = ConvertToDateTime(spouse.Passport.Date);
            }
            // Birth date and place sit beside the passport block in the json, so they are read
            // whether or not a passport block exists.
            model.Passport.BirthDate = ConvertToDateTime(spouse.BirthDate);
            model.Passport.BirthPlace = spouse.BirthPlace;

            DateTime? dateOfMarriage = null;
            DateTime? dateOfDivorce = null;
            if (spouse.Marriage != null)
            {
                dateOfMarriage = ConvertToDateTime(spouse.Marriage.DateOfMarriage);
                dateOfDivorce = ConvertToDateTime(spouse.Marriage.DateOfDivorce);

                // Only one set of certificate serial/number/issuer exists per spouse. When a
                // divorce date is present, that set is assigned to the divorce certificate.
                if (dateOfDivorce != null)
                {
                    // Определяем, что это свидетельство о расторжении.
                    var divorceCert = new Certificate();
                    divorceCert.CertificateType = CertificateKind.Divorce;
                    divorceCert.Name = Certificate.GetCertificateTitle(divorceCert.CertificateType, false);
                    divorceCert.Date = dateOfDivorce;
                    divorceCert.Serial = spouse.CertificateSerial;
                    divorceCert.Number = spouse.CertificateNumber;
                    divorceCert.GivenBy = spouse.CertificateIssued;
                    // Certificates is keyed by kind, and Dictionary.Add throws on a duplicate key.
                    // Each kind is added at most once per spouse: the divorce certificate here,
                    // the marriage certificate either in the next block or in the dateless
                    // fallback (never both, since the fallback requires both dates to be null),
                    // and the death certificate once.
                    model.Certificates.Add(divorceCert.CertificateType, divorceCert);
                }

                //Определяем, что это свидетельство о браке.
                if (dateOfMarriage != null)
                {
                    var marriageCert = new Certificate();
                    marriageCert.CertificateType = CertificateKind.Marriage;
                    marriageCert.Name = Certificate.GetCertificateTitle(marriageCert.CertificateType, false);
                    marriageCert.Date = dateOfMarriage;
                    // With a divorce present, the marriage certificate keeps only its date. The
                    // document fields have already gone to the divorce certificate.
                    if (dateOfDivorce == null)
                    {
                        // Если свидетельства о разводе нет, то заполняем свидетельство о браке.
                        marriageCert.Serial = spouse.CertificateSerial;
                        marriageCert.Number = spouse.CertificateNumber;
                        marriageCert.GivenBy = spouse.CertificateIssued;
                    }
                    model.Certificates.Add(marriageCert.CertificateType, marriageCert);
                }

                // A contract is added when any of name, number or date is non-blank. An unparsable
                // date is stored as null.
                var hasMarriageContract = HasMarriageContract(spouse.Marriage);
                if (hasMarriageContract)
                {
                    var contract = new DocumentInfo();
                    contract.Name = spouse.Marriage.ContractName;
                    contract.Number = spouse.Marriage.ContractNumber;
                    contract.Date = ConvertToDateTime(spouse.Marriage.ContractDate);
                    model.MarriageContracts.Add(contract);
                }
            }

            // При отсутствии данных о браке и разводе, если есть другие данные из данного блока, то заполняем свидетельство о браке с отсутствующими датами.
            var hasCser = !(string.IsNullOrEmpty(spouse.CertificateSerial) && string.IsNullOrEmpty(spouse.CertificateNumber));
            var hasCgiven = !string.IsNullOrEmpty(spouse.CertificateIssued);
            // Reached only when both dates are missing or unparsable, so it never collides with
            // the marriage certificate added above.
            if (dateOfMarriage == null && dateOfDivorce == null && (hasCser || hasCgiven))
            {
                var marriageCert = new Certificate();
                marriageCert.CertificateType = CertificateKind.Marriage;
                marriageCert.Name = Certificate.GetCertificateTitle(marriageCert.CertificateType, false);
                marriageCert.Date = null;
                marriageCert.Serial = spouse.CertificateSerial;
                marriageCert.Number = spouse.CertificateNumber;
                marriageCert.GivenBy = spouse.CertificateIssued;
                model.Certificates.Add(marriageCert.CertificateType, marriageCert);
            }

            if (spouse.PreviousFio != null)
            {
                // Each earlier full name of the spouse becomes one PreviousData entry, in json
                // order.
                foreach (var previousFio in spouse.PreviousFio)
                {
                    var prevData = new DebtorAddress.Applicant();
                    prevData.LastName = previousFio.LastName;
                    prevData.FirstName = previousFio.FirstName;
                    prevData.MiddleName = previousFio.MiddleName;

                    model.PreviousData.Add(prevData);
                }
            }

            // The death block counts as data only if it differs from a default-constructed model.
            // A present but untouched block adds no certificate.
            var hasDeathData = HasDeathDataEntry(spouse);
            if (hasDeathData)
            {
                // Определяем, что это свидетельство о смерти.
                var deathCert = new Certificate();
                deathCert.CertificateType = CertificateKind.Death;
                deathCert.Date = spouse.DeathDataEntry.DeathDate;
                deathCert.Name = spouse.DeathDataEntry.Document;
                // The document title from the json is used as the certificate name. Otherwise the
                // standard death certificate title is used.
                if (string.IsNullOrEmpty(deathCert.Name))
                    deathCert.Name = Certificate.GetCertificateTitle(CertificateKind.Death, false);
                deathCert.Serial = spouse.DeathDataEntry.Series;
                deathCert.Number = spouse.DeathDataEntry.Number;
                deathCert.GivenBy = spouse.DeathDataEntry.Given;
                model.Certificates.Add(deathCert.CertificateType, deathCert);
            }

            // Устанавливаем родство.
            var hasDivorceCert = model.Certificates.ContainsKey(CertificateKind.Divorce);
            var hasDeathCert = model.Certificates.ContainsKey(CertificateKind.Death);
            // Any divorce or death certificate makes the relationship Widow; otherwise it is
            // Spouse. This is decided only from the certificate keys built above.
            if (hasDivorceCert || hasDeathCert) model.Relationship = RelationshipType.Widow;
            else model.Relationship = RelationshipType.Spouse;

            return model;
        }

        /// <summary>
        /// Определяет наличие информации о мантораке.
        /// </summary>
        /// <param name="marriage">Модель, заполненная информацией о мантораке.</param>
        /// <returns>Существует ли наверняка данные о мантораке(true - да, false - нет).</returns>
        private bool HasMarriageContract(MarriageRecord marriage)
        {
            if (marriage == null) return false;
            // A contract counts as present if its number, name or date is non-blank.
            var hasContractNAme = !string.IsNullOrWhiteSpace(marriage.ContractNumber) || !string.IsNullOrWhiteSpace(marriage.ContractName);
            if (hasContractNAme || !string.IsNullOrWhiteSpace(marriage.ContractDate)) return true;
            return false;
        }

        /// <summary>
        /// Конвертирует модели таблицы DebtorFamily в модели для сохранения в БД.
        /// </summary>
        /// <param name="debtorFamilies">Модели таблицы DebtorFamily.</param>
        /// <returns>Модели для сохранения в БД.</returns> 
        private List<Addresses3.Applicant> ConvertToDebtorFamilyDbModel(List<DebtorFamilyModel> debtorFamilies)
        {
            var debtorFamilyDbModels = new List<Addresses3.Applicant>();
            foreach (var item in debtorFamilies)
            {
                var debtorFamilyDbModel = new Addresses3.Applicant();
                debtorFamilyDbModel.Id = item.Id;
                debtorFamilyDbModel.DebtorId = item.DebtorId;
                debtorFamilyDbModel.ContactId = item.ContactId;
                debtorFamilyDbModel.Lastname = item.Lastname;
                debtorFamilyDbModel.Firstname = item.Firstname;
                debtorFamilyDbModel.Middlename = item.Middlename;
                debtorFamilyDbModel.Sex = item.Sex;
                debtorFamilyDbModel.INN = item.INN;
                debtorFamilyDbModel.SNILS = item.SNILS;
                debtorFamilyDbModel.PostIndex = item.PostIndex;
                debtorFamilyDbModel.Region = item.Region;
                debtorFamilyDbModel.RegionId = item.RegionId;
                debtorFamilyDbModel.City = item.City;
                debtorFamilyDbModel.AAddress = item.AAddress;
                // Birth data is taken from the passport sub-model. This mirrors the spouse
                // conversion, which puts birth date and place there.
                debtorFamilyDbModel.BirthDate = item.Passport.BirthDate;
                debtorFamilyDbModel.BirthPlace = item.Passport.BirthPlace;
                debtorFamilyDbModel.PassportSerial = item.Passport.Serial;
                debtorFamilyDbModel.PassportNumber = item.Passport.Number;
                debtorFamilyDbModel.PassportGivenBy = item.Passport.GivenBy;
                debtorFamilyDbModel.PassportGivenByCode = item.Passport.GivenCode;
                debtorFamilyDbModel.PassportGivenDate = item.Passport.GivenDate;

                // Certificate keys are stored as byte values of CertificateKind, so the json holds
                // numeric keys instead of enum names.
                debtorFamilyDbModel.CertificatesJson = JsonConvert.SerializeObject(SerializeCertificate(item.Certificates));
                debtorFamilyDbModel.MarriageContractsJson = JsonConvert.SerializeObject(item.MarriageContracts);
                debtorFamilyDbModel.PreviousDataJson = JsonConvert.SerializeObject(item.PreviousData);

                debtorFamilyDbModel.Relationship = item.Relationship;
                debtorFamilyDbModel.IsDependent = item.IsDependent;
                debtorFamilyDbModel.IsHeir = item.IsHeir;
                debtorFamilyDbModel.LivingWageType = item.LivingWageType;
                debtorFamilyDbModel.NoPayReason = item.NoPayReason;
                debtorFamilyDbModel.ReachAgeNotify = item.ReachAgeNotify;
                debtorFamilyDbModel.RequestFoundationDate = item.RequestFoundation.FoundationDate;
                debtorFamilyDbModel.RequestFoundationType = item.RequestFoundation.FoundationType;

                debtorFamilyDbModels.Add(debtorFamilyDbModel);
            }
            return debtorFamilyDbModels;
        }

        /// <summary>
        /// Конвертирование словаря, с ключом типа CertificateKind в словарь с ключом типа byte.
        /// </summary>
        /// <param name="some">Словарь с ключом типа CertificateKind.</param>
        /// <returns>Конвертированный словарь.</returns>
        private Dictionary<byte, Certificate> SerializeCertificate(Dictionary<CertificateKind, Certificate> some)
        {
            var res = new Dictionary<byte, Certificate>();
            foreach (var key in some.Keys) 
                res.Add((byte)key, some[key]);
            return res;
        }

        /// <summary>
        /// Сохраняет запись о супруге в таблице DebtorFamily.
        /// </summary>
        /// <param name="model">Данные записи о супруге.</param>
        private void SaveDebtorFamilyDbModel(Addresses3.Applicant model)
        {
            // Формируем запрос на добавление записи в таблицу DebtorFamily.
            var query = @"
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
                using (var cmd = GetCommand(query))
                {
                    AddParameterWithValue(cmd, "@id", DbType.Guid, model.Id);
                    AddParameterWithValue(cmd, "@debtor_id", DbType.Guid, model.DebtorId);
                    AddParameterWithValue(cmd, "@contact_id", DbType.Guid, DbValue(model.ContactId));
                    // Blank surnames and first names are replaced so the required columns are
                    // always filled. The replacement also changes the model the caller holds.
                    if (string.IsNullOrWhiteSpace(model.Lastname)) model.Lastname = "Не_указано";
                    // The length argument makes the string trimmed and cut to the column size. For
                    // example, a 60-character surname is stored as its first 50 characters.
                    AddParameterWithValue(cmd, "@lastname", DbType.String, DbValue(model.Lastname), 50);
                    if (string.IsNullOrWhiteSpace(model.Firstname)) model.Firstname = "Не_указано";
                    AddParameterWithValue(cmd, "@firstname", DbType.String, DbValue(model.Firstname), 50);
                    AddParameterWithValue(cmd, "@middlename", DbType.String, DbValue(model.Middlename), 50);
                    AddParameterWithValue(cmd, "@sex", DbType.Boolean, model.Sex);
                    AddParameterWithValue(cmd, "@inn", DbType.String, DbValue(model.INN), 12);
                    AddParameterWithValue(cmd, "@snils", DbType.String, DbValue(model.SNILS), 11);
                    AddParameterWithValue(cmd, "@post_index", DbType.String, DbValue(model.PostIndex), 6);
                    AddParameterWithValue(cmd, "@region", DbType.String, DbValue(model.Region), 255);
                    // DbValue is applied to nullable values so a missing value reaches the
                    // database as a null parameter.
                    AddParameterWithValue(cmd, "@region_id", DbType.Int16, DbValue(model.RegionId));
                    AddParameterWithValue(cmd, "@city", DbType.String, DbValue(model.City), 100);
                    AddParameterWithValue(cmd, "@a_address", DbType.String, DbValue(model.AAddress), 255);
                    AddParameterWithValue(cmd, "@birth_date", DbType.DateTime, DbValue(model.BirthDate));
                    AddParameterWithValue(cmd, "@birth_place", DbType.String, DbValue(model.BirthPlace), 255);
                    AddParameterWithValue(cmd, "@passport_serial", DbType.String, DbValue(model.PassportSerial), 4);
                    AddParameterWithValue(cmd, "@passport_number", DbType.String, DbValue(model.PassportNumber), 6);
                    AddParameterWithValue(cmd, "@passport_given_by", DbType.String, DbValue(model.PassportGivenBy), 255);
                    AddParameterWithValue(cmd, "@passport_given_code", DbType.String, DbValue(model.PassportGivenByCode), 7);
                    AddParameterWithValue(cmd, "@passport_given_date", DbType.DateTime, DbValue(model.PassportGivenDate));
                    AddParameterWithValue(cmd, "@certificates_json", DbType.String, DbValue(model.CertificatesJson));
                    AddParameterWithValue(cmd, "@previous_data_json", DbType.String, DbValue(model.PreviousDataJson));
                    // Enum-valued columns are bound as Byte on MS Access and Int16 on PostgreSQL.
                    // The value itself is always cast to byte first.
                    AddParameterWithValue(cmd, "@relationship", _IsMSAccess ? DbType.Byte : DbType.Int16, (byte)model.Relationship);
                    AddParameterWithValue(cmd, "@is_dependent", DbType.Boolean, model.IsDependent);
                    AddParameterWithValue(cmd, "@is_heir", DbType.Boolean, model.IsHeir);
                    AddParameterWithValue(cmd, "@living_wage_type", _IsMSAccess ? DbType.Byte : DbType.Int16, (byte)model.LivingWageType);
                    AddParameterWithValue(cmd, "@no_pay_reason", DbType.String, DbValue(model.NoPayReason), 255);
                    AddParameterWithValue(cmd, "@reach_age_notify", _IsMSAccess ? DbType.Byte : DbType.Int16, (byte)model.ReachAgeNotify);
                    // The nullable enum needs an explicit branch because the byte cast cannot be
                    // applied to a missing value.
                    if (model.RequestFoundationType.HasValue)
                        AddParameterWithValue(cmd, "@request_foundation_type", _IsMSAccess ? DbType.Byte : DbType.Int16, (byte)model.RequestFoundationType.Value);
                    else
                        AddParameterWithValue(cmd, "@request_foundation_type", _IsMSAccess ? DbType.Byte : DbType.Int16, DBNull.Value);
                    AddParameterWithValue(cmd, "@request_foundation_date", DbType.DateTime, DbValue(model.RequestFoundationDate));
                    AddParameterWithValue(cmd, "@marriage_contracts_json", DbType.String, DbValue(model.MarriageContractsJson));
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DBUpdateException("Ошибка при добавлении записи о супруге / иждивенце / наследнике.", ex);
            }
        }

        /// <summary>
        /// Конвертирует данные в новый тип json для таблицы Debtor.
        /// </summary>
        /// <param name="jsonModel">Модель конвертированных данных json из таблицы Debtor.</param>
        /// <returns>Новая модель json для таблицы Debtor.</returns>
        private FinancialInfo ConvertToSpouseDebtorInfoModel(DebtorData2 jsonModel)
        {
            var model = new FinancialInfo();
            model.months = jsonModel.months;
            model.incomeSum = jsonModel.incomeSum;
            model.reasonIncomesExpenses = jsonModel.reasonIncomesExpenses;
            model.unemployed = jsonModel.unemployed;
            model.medicationSum = jsonModel.medicationSum;
            model.reasonMedicationExpenses = jsonModel.reasonMedicationExpenses;
            model.alimonySum = jsonModel.alimonySum;
            model.reasonAlimonyExpenses = jsonModel.reasonAlimonyExpenses;
            model.otherSum = jsonModel.otherSum;
            model.reasonOtherExpenses = jsonModel.reasonOtherExpenses;
            model.widower = jsonModel.widower;
            model.reasonWidower = jsonModel.reasonWidower;
            model.deceased = jsonModel.deceased; 
            model.incomes = jsonModel.incomes;
            model.heirs = jsonModel.heirs;
            // Dependants are converted into the new model and stay in the Debtor json, unlike
            // spouses.
            model.dependents = ConvertToListPreviousModelFromListDependentBnkrmtModel(jsonModel.dependents);
            model.pName = jsonModel.pName;
            return model;
        }

        /// <summary>
        /// Конвертирует данные об иждивенцах в новый формат.
        /// </summary>
        /// <param name="dependents">Данные об иждивенцах в старом формате.</param>
        /// <returns>Данные об иждивенцах в новом формате.</returns>
        private IList<Dependent> ConvertToListPreviousModelFromListDependentBnkrmtModel(IList<DebtorRecord> dependents)
        {
            // A missing dependants list becomes an empty list, so the new json always contains the
            // array.
            if(dependents == null) return new List<Dependent>();
            var models = new List<Dependent>();
            foreach (var dependent in dependents)
            {
                var model = new Dependent();
                model.IsDependent = dependent.IsDependent;
                model.LastName = dependent.LastName;
                model.FirstName = dependent.FirstName;
                model.MiddleName = dependent.MiddleName;
                model.Sex = dependent.Sex;
                model.INN = dependent.INN;
                model.SNILS = dependent.SNILS;
                model.BirthDate = dependent.BirthDate;
                
                var livingWageType = dependent.LivingWageType;
                DebtorRecord.LivingWageLevel livingWageTypeEnum = DebtorRecord.LivingWageLevel.полный;
                // The parse ignores case. If it fails, the out value is overwritten with the
                // enum's zero value, not with the initializer above. A member not listed in the
                // switch leaves the model's own default in place.
                Enum.TryParse<DebtorRecord.LivingWageLevel>(livingWageType, true, out livingWageTypeEnum);
                switch (livingWageTypeEnum)
                {
                    case DebtorRecord.LivingWageLevel.полный:
                        model.LivingWageType = LivingWageKind.Whole;
                        break;
                    case DebtorRecord.LivingWageLevel.половина:
                        model.LivingWageType = LivingWageKind.Half;
                        break;
                    case DebtorRecord.LivingWageLevel.не_выплачивается:
                        model.LivingWageType = LivingWageKind.None;
                        break;
                }
                model.Passport.Serial = dependent.Passport.Serial;
                model.Passport.Number = dependent.Passport.Number;
                model.Passport.GivenBy = dependent.Passport.GivenBy;
                model.Passport.GivenCode = dependent.Passport.GivenCode;
                model.Passport.GivenDate = dependent.Passport.GivenDate;
                model.Passport.BirthDate = dependent.Passport.BirthDate;
                model.Passport.BirthPlace = dependent.Passport.BirthPlace;
                model.BirthDate = dependent.BirthDate;
                model.Address = dependent.Address;
                model.Relationship = dependent.Relationship;
                model.Certificate = dependent.Certificate;
                model.RequestFoundation = dependent.RequestFoundation;
                model.NoPayReason = dependent.NoPayReason;

                var notificationReachAge = dependent.NotificationReachAge;
                DebtorRecord.ReachAgeCategory notificationReachAgeEnum = DebtorRecord.ReachAgeCategory.noNotify;
                // Same rule as above: a failed case-insensitive parse yields the enum's zero
                // value, and an unlisted member leaves NotificationReachAge unchanged.
                Enum.TryParse<DebtorRecord.ReachAgeCategory>(notificationReachAge, true, out notificationReachAgeEnum);
                switch (notificationReachAgeEnum)
                {
                    case DebtorRecord.ReachAgeCategory.noNotify:
                        model.NotificationReachAge = NotifyAge.noNotify;
                        break;
                    case DebtorRecord.ReachAgeCategory.age18:
                        model.NotificationReachAge = NotifyAge.age18;
                        break;
                    case DebtorRecord.ReachAgeCategory.age23:
                        model.NotificationReachAge = NotifyAge.age23;
                        break;
                }

                models.Add(model);
            }
            return models;
        }

        /// <summary>
        /// Сохраняет обновлённые данные в таблице Debtor.
        /// </summary>
        /// <param name="info">Данные о супругах и иждивенцах.</param>
        private void SaveDebtor(DebtorProfile info)
        {
            // Формируем запрос на обновление записей в таблице Debtor.
            var query = @"
UPDATE Deptor 
SET json = @json 
WHERE deptor_id = @deptor_id";

            try
            {
                using (var cmd = GetCommand(query))
                {
                    // Overwrites the whole json column of the debtor with the converted model.
                    AddParameterWithValue(cmd, "@json", DbType.String, info.Json);
                    AddParameterWithValue(cmd, "@deptor_id", DbType.Guid, info.DebtorId);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DBUpdateException($"Ошибка при сохранении данных должника (deptor_id = {info.DebtorId}).", ex);
            }
        }

        /// <summary>
        /// Получение идентификатора контрагента по инн и полному имени.
        /// </summary>
        /// <param name="inn">ИНН.</param>
        /// <param name="lastname">Фамилия.</param>
        /// <param name="firstname">Имя.</param>
        /// <param name="middlename">Отчество.</param>
        /// <returns>Идентификатор контрагента из таблицы Contact.</returns>
        protected virtual Guid? GetContactIdByINNAndName(string inn, string lastname, string firstname, string middlename)
        {
            // Проверка входных данных.
            if (string.IsNullOrWhiteSpace(inn) || string.IsNullOrWhiteSpace(lastname) || string.IsNullOrWhiteSpace(firstname))
                return null;

            // Формиррование строки поиска.
            string lName = lastname.Trim().ToLower();
            string fName = firstname.Trim().ToLower();
            string mName = !string.IsNullOrWhiteSpace(middlename) ? middlename.Trim().ToLower() : string.Empty;
            // The cache key is INN_last_first, plus "_middle" when a middle name is given. For
            // example: "7701234567_иванов_иван_иванович".
            var key = new StringBuilder(inn + "_" + lName + "_" + fName);
            if (!string.IsNullOrEmpty(middlename)) key.AppendFormat("_{0}", mName);

            // Если идентификатор найден в кеше возвращаем его.
            if (_contactsIds.ContainsKey(key.ToString()))
            {
                return _contactsIds[key.ToString()];
            }
            else
            {
                // Формируем запрос на получение записи в таблице Contact.
                var query = @"
SELECT contact_id, lastname, firstname, middlename, type_id 
FROM Contact 
WHERE type_id = @type_id AND inn = @inn";
                try
                {
                    using (var cmd = GetCommand(query))
                    {
                        // Установки параметра: type_id.
                        AddParameterWithValue(cmd, "@type_id", DbType.Guid, _physicalPersonotypeId);

                        // Установки параметра: inn.
                        AddParameterWithValue(cmd, "@inn", DbType.String, inn);

                        // Получаем необходимые поля из БД.
                        using (var reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                var info = new ContactPerson();
                                info.ContactId = ReadOrDefault<Guid>(reader, "contact_id");
                                info.Lastname = ReadOrDefault<string>(reader, "lastname", string.Empty).ToLower();
                                info.Firstname = ReadOrDefault<string>(reader, "firstname", string.Empty).ToLower();
                                info.Middlename = ReadOrDefault<string>(reader, "middlename", string.Empty).ToLower();
                                // A match needs all three names to be equal. A missing middle name
                                // matches only an empty or null stored middle name.
                                if (info.Lastname == lName && info.Firstname == fName && info.Middlename == mName)
                                {
                                    _contactsIds.Add(key.ToString(), info.ContactId);
                                    // The first matching row wins when several contacts share the
                                    // same INN and names.
                                    return info.ContactId;
                                }
                            }
                        }
                    }
                }
                catch(Exception ex)
                {
                    throw new DBUpdateException("Ошибка при поиске контрагента для связи с записью о супруге / иждивенце / наследнике.", ex);
                }

                return null;
            }
        }

        /// <summary>
        /// Конвертирует дату в тип DateTime.
        /// </summary>
        /// <param name="date">Дата, подлежащая конвертации.</param>
        /// <returns>Конвертированная дата.</returns>
        private DateTime? ConvertToDateTime(string date)
        {
            var dt = DateTime.MinValue;
            // TryParse uses the current culture. Empty or unparsable text yields null rather than
            // an exception.
            if ((!string.IsNullOrEmpty(date)) && DateTime.TryParse(date, out dt))
                return dt;
            else return null;
        }

        /// <summary>
        /// Проверяет, есть ли в свидетельстве о смерти о смерти данные.
        /// </summary>
        /// <param name="spouse">Модель свидетельства о смерти.</param>
        /// <returns>Есть ли в свидетельстве о смерти о смерти данные.</returns>
        private bool HasDeathDataEntry(Spouse spouse)
        {
            if (spouse.DeathDataEntry == null) return false;
            var t = new To6300Models.SpouseDeathDataEntryModel6200();
            // Any field differing from the defaults of a new SpouseDeathDataEntryModel6200 means
            // the block holds real data.
            if ((t.DeathDate != spouse.DeathDataEntry.DeathDate) || (t.Document != spouse.DeathDataEntry.Document) ||
                (t.Series != spouse.DeathDataEntry.Series) || (t.Number != spouse.DeathDataEntry.Number) ||
                (t.Given != spouse.DeathDataEntry.Given)) return true;
            return false;
        }

        /// <summary>
        /// Удаляет все не числовые символы в строке.
        /// </summary>
        /// <param name="value">Исходная строка.</param>
        /// <returns>Строка, содержащая только цифры.</returns>
        private string RemoveNotNumber(string value)
        {
            // Null passes through unchanged so DbValue can turn it into a database null.
            if (value == null) return value;
            return Regex.Replace(value, @"[^\d]", "");
        }

        /// <summary>
        /// Генерирует идентификатор GUID.
        /// </summary>
        /// <returns>Сгенерированный идентификатор.</returns>
        protected virtual Guid GenerateGuid()
        {
            return Guid.NewGuid();
        }

        /// <summary>
        /// Получает информацию о самой последней (по дате открытия) процедуре по должнику.
        /// </summary>
        /// <param name="sourceData">Информация о должнике.</param>
        /// <returns>Наименование процедуры.</returns>
        private string GetInfoOfManagerProcedure(DebtorProfile sourceData)
        {
            // Same engine split as in GetData: TOP 1 for MS Access, LIMIT 1 for PostgreSQL.
            var topOneParam = _IsMSAccess ? "TOP 1" : "";
            var limitOneParam = _IsMSAccess ? "" : "LIMIT 1";

            // Picks the procedure with the latest start. Among procedures with the same start
            // date, DESC on closed puts closed ones first.
            var query = $@"
SELECT {topOneParam} MP.manproc_id, MP.closed, P.shortname 
FROM (ManagerProcedure MP
INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id)
WHERE MP.deptor_id = @deptor_id
ORDER BY MP.procedure_start DESC, MP.closed DESC {limitOneParam}";
            
            try
            {
                var sb = new StringBuilder();
                using (var cmd = GetCommand(query))
                {
                    AddParameterWithValue(cmd, "@deptor_id", DbType.Guid, sourceData.DebtorId);
                    
                    using (var reader = cmd.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            var manprocId = ReadOrDefault<Guid>(reader, "manproc_id");
                            var closed = ReadOrDefault<bool>(reader, "closed");
                            var shortname = ReadOrDefault<string>(reader, "shortname", string.Empty);
                            // The result looks like "<debtor name>, <procedure short name>". It is
                            // used for both the log and the user report.
                            sb.AppendFormat("{0}, {1}", sourceData.Name, shortname);
                        }
                    }
                }
                if (sb.Length > 0) return sb.ToString();
                return null;
            }
            catch(Exception ex)
            {
                // Lookup errors are logged and turned into null. The debtor's conversion then goes
                // on without a procedure name.
                _logger.Error($"Произошла ошибка при получении информации о процедуре.", ex);
                return null;
            }
        }

        #region Работа с БД

        /// <summary>
        /// Создаёт запрос к БД.
        /// </summary>
        /// <param name="query">Скрипт запроса.</param>
        /// <returns>Данные запроса.</returns>
        private IDbCommand GetCommand(StringBuilder query)
        {
            return GetCommand(query.ToString());
        }

        /// <summary>
        /// Создаёт запрос к БД.
        /// </summary>
        /// <param name="query">Скрипт запроса.</param>
        /// <returns>Данные запроса.</returns>
        private IDbCommand GetCommand(string query)
        {
            var cmd = _conn.CreateCommand();
            cmd.CommandText = query;
            // Every command joins the caller's transaction, so all inserts and updates commit or
            // roll back together.
            cmd.Transaction = _tr;

            return cmd;
        }

        /// <summary>
        /// Добавляет параметры для запросов в БД.
        /// </summary>
        /// <param name="cmd">Запрос в БД.</param>
        /// <param name="name">Имя параметра.</param>
        /// <param name="type">Тип параметра.</param>
        /// <param name="value">Значение параметра.</param>
        /// <param name="maxLenght">Максимальное количество символов, необходимое для строкового значение.</param>
        private void AddParameterWithValue(IDbCommand cmd, string name, DbType type, object value, int maxLenght = 0)
        {
            // Only string values with a positive length limit are trimmed and truncated. Other
            // values are passed through unchanged.
            if (value is string && maxLenght > 0) value = FixedSize(cmd, value.ToString(), maxLenght);
            DBCommandsHelper.AddParameterWithValue(cmd, name, type, value);
        }

        private string FixedSize(IDbCommand cmd, string val, int maxLenght)
        {
            if (val == null) return val;
            string trimVal = val.Trim();
            // Values shorter than the limit are returned trimmed. Otherwise the trimmed text is
            // cut to exactly maxLenght characters.
            if (trimVal.Length < maxLenght) return val.Trim();
            else
            {
                return val.Trim().Substring(0, maxLenght);
            }
        }

        /// <summary>
        /// Получает значение, подлежащее сохранению в БД.
        /// </summary>
        /// <param name="value">Значение.</param>
        /// <returns>Значение, подлежащее сохранению в БД.</returns>
        public object DbValue(object value)
        {
            return DBCommandsHelper.DbValue(value);
        }

        /// <summary>
        /// Получает значение поля типа T из БД или  значение по-умолчанию, если поле не найдено.
        /// </summary>
        /// <typeparam name="T">Тип поля.</typeparam>
        /// <param name="reader">Объект для чтения курсора БД.</param>
        /// <param name="name">Имя поля.</param>
        /// <param name="def">Значение по умолчанию для типа T.</param>
        /// <returns>Значение поля типа T из БД.</returns>
        private T ReadOrDefault<T>(IDataReader reader, string name, T def = default(T))
        {
            return DBCommandsHelper.ReadOrDefault<T>(reader, name, def);
        }

        #endregion Работа с БД

        #region IDispose

        public void Dispose()
        {
            _onUpdateErrorMessage = null;
        }

        #endregion IDispose

        #endregion Конструкторы, методы
    }
}
