/*
 * Rewrites the dependents array inside each debtor's JSON so that every dependent carries the
 * age-18 notification setting, as a one-off upgrade step for a database at version 4.200. Update
 * pages through Deptor rows in deptor_id order, 50 at a time, and uses the last id of each page as
 * the lower bound of the next query. Each JSON is parsed, its dependents are normalized through
 * the nested Dependent type and serialized again, and a row is written back only when the
 * conversion returns a string. All reads and writes use the caller's connection and transaction,
 * and failures surface as DBUpdateException.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Linq;
using System.Text;
using Newtonsoft.Json;
using log4net;

namespace GALRIRIX.GARTARO.DBUpdate.DebtorUpdate
{
    public class DebtorDependentsJsonTo4200
    {

        /// <summary>
        /// Обновление информации о детях всех должников.
        /// </summary>
        /// <param name="versionDb">Версия обновляемой БД</param>
        /// <param name="conn">Подключение к хранилищу данных</param>
        /// <param name="updateTrans">Транзакция</param>
        public static void UpdateDetorDependentsTo4200(Version versionDb, IDbConnection conn, IDbTransaction updateTrans)
        {
            // Runs only for a version of exactly 4.200 given with two components: System.Version
            // sets Build to -1 when built from "4.200", so Build < 0 rejects 4.200.0 and any later
            // build.
            if (versionDb.Major == 4 && versionDb.Minor == 200)
            {
                if (versionDb.Build < 0)
                {
                    var debtorDependentsJsonTo4200 = new DebtorDependentsJsonTo4200();
                    debtorDependentsJsonTo4200.Update(conn, updateTrans);
                }
            }
        }
                /// <summary>
                /// One logger shared by all instances; Update writes the start and end messages of
                /// the pass through it.
                /// </summary>
                private static ILog log = LogManager.GetLogger(typeof(DebtorDependentsJsonTo4200));

        /// <summary>
        /// Обновление информации о детях всех должников.
        /// </summary>
        /// <param name="conn">Подключение к хранилищу данных</param>
        /// <param name="updateTrans">Транзакция</param>
        public void Update(IDbConnection conn, IDbTransaction updateTrans)
        {
            try
            {
                log.Info("Начало обновления признаков уведомления о достижении иждивенцем возраста 18 лет 4.100.3--4.200..");
                // Starts from an empty batch so the first LoadData call gets a null LastDebtorId
                // and reads from the lowest deptor_id.
                var batchData = new DependentBatch();
                do
                {
                    // Each call returns the page after the previous page's last id: if page one
                    // ends at id X, page two asks for deptor_id > X. Paging goes by id rather than
                    // by json content, so rows already rewritten in this pass are not read again.
                    batchData = LoadData(conn, updateTrans, batchData.LastDebtorId);

                    foreach (var batchItem in batchData.DataBatch)
                    {
                        Guid debtorId = batchItem.Key;
                        string deptorJson = batchItem.Value;

                        // Сконвертировать данные о детях должника
                        deptorJson = ConvertDeptorDependentsData(deptorJson);

                        // Null means the debtor has no dependents key or an empty list; such rows
                        // are left untouched.
                        if (!string.IsNullOrEmpty(deptorJson))
                        {
                            SaveData(conn, updateTrans, debtorId, deptorJson);
                        }
                    }
                }
                while (batchData.DataBatch.Count > 0);
                // Reached only when a query returns no rows, so a last page of fewer than 50 rows
                // is always followed by one more query that comes back empty.
                log.InfoFormat("Окончание обновления признаков уведомления о достижении иждивенцем возраста 18 лет 4.100.3--4.200.");
            }
            catch (Exception ex)
            {
                // Errors from LoadData and SaveData arrive already wrapped in DBUpdateException
                // and are wrapped once more here with this message.
                throw new DBUpdateException("Произошла ошибка при обновлении признаков уведомления о достижении иждивенцем возраста 18 лет.", ex);
            }
        }

        #region load data
        /// <summary>
        /// Получить данные об иждивенцах 50 должников.
        /// </summary>
        /// <param name="conn">Подключение к хранилищу данных</param>
        /// <param name="updateTrans">Транзакция</param>
        private DependentBatch LoadData(IDbConnection conn, IDbTransaction updateTrans, Guid? deptorId)
        {
            DependentBatch batchData = new DependentBatch();
            Guid? lastId = null;
            try
            {
                using (var dataComm = CreateLoadDataCommand(conn, updateTrans, deptorId))
                using (var dataReader = dataComm.ExecuteReader())
                {
                    while (dataReader.Read())
                    {
                        // Rows come in deptor_id order, so the id held after the loop is the
                        // largest on the page and becomes the next page's lower bound; on an empty
                        // page it stays null, which then only ends the loop.
                        lastId = dataReader.GetGuid(0);
                        // GetString is reached only for non-NULL json because the query filters
                        // NULL values out.
                        string deptorJson = dataReader.GetString(1);
                        batchData.DataBatch.Add(lastId.Value, deptorJson);
                    }

                }
            }
            catch (Exception ex)
            {
                throw new DBUpdateException("Произошла ошибка при получении данных должника.", ex);
            }
            batchData.LastDebtorId = lastId;
            return batchData;
        }

        /// <summary>
        /// Создать команду, для получения данных о детях должников.
        /// </summary>
        /// <param name="conn">Подключение к хранилищу данных</param>
        /// <param name="updateTrans">Транзакция</param>
        /// <param name="debtorId">Позиция последнего обработанного должника</param>
        /// <returns>Команда, готовая к вызову</returns>
        private IDbCommand CreateLoadDataCommand(IDbConnection conn, IDbTransaction updateTrans, Guid? debtorId)
        {
            // Picks the row-limit syntax: TOP 50 after SELECT for an OleDb connection, LIMIT 50 at
            // the end for any other connection. The ORDER BY is what lets consecutive 50-row pages
            // follow one another without gaps or overlaps.
            var isSqlServerCode = IsSqlServerCode(conn);
            StringBuilder update = new StringBuilder();
            update.Append("SELECT ");
            if (isSqlServerCode)
                update.Append("TOP 50 ");
            update.Append("deptor_id, json FROM Deptor ");
            // Rows without JSON text are never returned, so every row handed to the converter has
            // something to parse.
            update.Append("WHERE json IS NOT NULL AND json <> @empty_string ");
            if (debtorId.HasValue)
                update.Append("AND deptor_id > @deptor_id ");
            update.Append("ORDER BY deptor_id ");
            if (!isSqlServerCode)
                update.Append("LIMIT 50");

            IDbCommand updateCmd = conn.CreateCommand();
            updateCmd.CommandText = update.ToString();
            // Both values are bound as parameters rather than spliced into the SQL text.
            AddParameterWithValue(updateCmd, "@empty_string", DbType.String, string.Empty);
            if (debtorId.HasValue)
                AddParameterWithValue(updateCmd, "@deptor_id", DbType.Guid, debtorId.Value);
            // назначить транзакцию
            updateCmd.Transaction = updateTrans;
            return updateCmd;
        }

        #endregion
        #region convert dependents data

        /// <summary>
        /// Сконвертировать данные о детях должника
        /// </summary>
        /// <param name="deptorJson">Json данные должника</param>
        /// <returns>null - если данные о детях не обновились; json, если есть изменения</returns>
        private string ConvertDeptorDependentsData(string deptorJson)
        {
            // The whole debtor document is read as a key/value map, so keys other than dependents
            // are carried over when it is serialized again.
            var data = JsonConvert.DeserializeObject<Dictionary<string, object>>(deptorJson);
            if (data.ContainsKey("dependents"))
            {
                // The dependents value is round-tripped: written back to JSON and read again as a
                // list of Dependent, whose setters validate livingWageType and
                // notificationReachAge. Only members declared on Dependent survive, so any other
                // key on a dependent object is not written back.
                string dependentsJson = JsonConvert.SerializeObject(data["dependents"]);
                var dependents = JsonConvert.DeserializeObject<IEnumerable<Dependent>>(dependentsJson);
                // A null or empty dependents list produces no change and a null result, which
                // makes Update skip the save.
                if (dependents != null && dependents.Any())
                {
                    foreach (var dependent in dependents)
                    {
                        // Every dependent gets age18, replacing whatever value the JSON held.
                        dependent.SetNotificationAge(Dependent.NotificationAge.age18);
                    }
                    // Puts the typed list in place of the original value so the returned JSON uses
                    // Dependent's property names and normalized values.
                    data["dependents"] = dependents;
                    return JsonConvert.SerializeObject(data);
                }
            }
            return null;
        }

        #endregion
        #region save data

        /// <summary>
        /// Сохранить ФЛ данные по должнику.
        /// </summary>
        /// <param name="conn">Подключение к хранилищу данных</param>
        /// <param name="updateTrans">Транзакция</param>
        /// <param name="debtorId">Первичный ключ должника</param>
        /// <param name="deptorJson">ФЛ данные по должнику</param>
        private void SaveData(IDbConnection conn, IDbTransaction updateTrans, Guid debtorId, string deptorJson)
        {
            try
            {
                using (var saveDataCommand = CreateSaveDataCommand(conn, updateTrans, debtorId, deptorJson))
                {
                    saveDataCommand.ExecuteNonQuery();
                }
            }
            catch(Exception ex)
            {
                throw new DBUpdateException("Произошла ошибка при сохранении данных ФЛ по должнику.", ex);
            }
        }

        /// <summary>
        /// Создание команды сохранения ФЛ данных по должнику.
        /// </summary>
        /// <param name="conn">Подключение к хранилищу данных</param>
        /// <param name="updateTrans">Транзакция</param>
        /// <param name="debtorId">Первичный ключ должника</param>
        /// <param name="deptorJson">ФЛ данные по должнику</param>
        /// <returns>Команда, готовая к вызову</returns>
        private IDbCommand CreateSaveDataCommand(IDbConnection conn, IDbTransaction updateTrans, Guid debtorId,
            string deptorJson)
        {
            StringBuilder update = new StringBuilder();
            update.Append("UPDATE Deptor ");
            update.Append("SET json = @json ");
            // Overwrites the whole json column of the one debtor matched by its key, inside the
            // shared transaction.
            update.Append("WHERE deptor_id = @deptor_id");
            IDbCommand updateCmd = conn.CreateCommand();
            updateCmd.CommandText = update.ToString();
            AddParameterWithValue(updateCmd, "@json", DbType.String, deptorJson);
            AddParameterWithValue(updateCmd, "@deptor_id", DbType.Guid, debtorId);
            // назначить транзакцию
            updateCmd.Transaction = updateTrans;
            return updateCmd;
        }
        #endregion
        #region helper methods

        /// <summary>
        /// Проверка соединения - для OleDb-подключений (SqlServer) вернет true, для остальных баз - false
        /// </summary>
        /// <param name="conn">Подключение к хранилищу данных</param>
        private bool IsSqlServerCode(IDbConnection conn)
        {
            // Any OleDb connection counts as this dialect; the result only chooses between TOP and
            // LIMIT when building the select.
            return conn is OleDbConnection;
        }
        /// <summary>
        /// Добавить значение в параметр запроса
        /// </summary>
        /// <param name="cmd">Ссылка на объект запроса</param>
        /// <param name="paramName">Наименование параметра запроса</param>
        /// <param name="dbType">Тип параметра запроса</param>
        /// <param name="value">Значение параметра запроса</param>
        private void AddParameterWithValue(IDbCommand cmd, string paramName, DbType dbType, object value)
        {
            IDbDataParameter idParam;
            idParam = cmd.CreateParameter();
            idParam.ParameterName = paramName;
            idParam.DbType = dbType;
            idParam.Value = value;
            cmd.Parameters.Add(idParam);
        }
        #endregion

        #region internal types
        /// <summary>
        /// Ребёнок из json должника.
        /// </summary>
        class Dependent
        {
            /// <summary>
            /// Allowed values of livingWageType; the member names themselves are the strings stored
            /// in the JSON.
            /// </summary>
            public enum LivingWageType
            {
                /// <summary>
                /// полный
                /// </summary>
                полный,
                /// <summary>
                /// половина
                /// </summary>
                половина,
                /// <summary>
                /// не выплачивается
                /// </summary>
                не_выплачивается
            }

            /// <summary>
            /// Allowed values of notificationReachAge, compared and stored by name only.
            /// </summary>
            public enum NotificationAge
            {
                noNotify,
                age18,
                age23
            }

            public string lastName { get; set; }
            public string firstName { get; set; }
            public string middleName { get; set; }
            public string birthDate { get; set; }
            /// <summary>
            /// The setter runs only when the JSON has this key, so an absent key leaves the value
            /// null. A present but empty or unknown value becomes полный: "половина" is kept, "xyz"
            /// is replaced.
            /// </summary>
            public string livingWageType
            {
                get { return _livingWageType; }
                set { _livingWageType = GetEnumStringValue<LivingWageType>(value, LivingWageType.полный.ToString()); }
            }
            public string noPayReason { get; set; }

            /// <summary>
            /// Same normalization with age18 as default: "age23" is kept, an empty string becomes
            /// "age18".
            /// </summary>
            public string notificationReachAge
            {
                get { return _notificationReachAge; }
                set
                {
                    _notificationReachAge = GetEnumStringValue<NotificationAge>(value,
                        NotificationAge.age18.ToString());
                }
            }

            /// <summary>
            /// Assigns through the property setter, so the enum name is checked against the same
            /// list it comes from.
            /// </summary>
            public void SetNotificationAge(NotificationAge notificationReachAge)
            {
                this.notificationReachAge = Enum.GetName(typeof(NotificationAge), notificationReachAge);
            }

            /// <summary>
            /// Matching is exact and case-sensitive against the names of T, so "AGE18" is replaced
            /// by the default.
            /// </summary>
            private string GetEnumStringValue<T>(string value, string defaultValue) where T : struct
            {
                if (string.IsNullOrEmpty(value))
                    return defaultValue;
                var array = Enum.GetNames(typeof(T));
                if (array.Contains(value))
                    return value;
                return defaultValue;
            }

            private string _livingWageType;
            private string _notificationReachAge;

            /// <summary>
            /// A dependent without noPayReason in the JSON is written back with an empty string
            /// instead of null.
            /// </summary>
            public Dependent()
            {
                noPayReason = string.Empty;
            }
        }

        /// <summary>
        /// One page of rows keyed by deptor_id with the raw JSON, plus the last id read, which
        /// LoadData sets and Update passes into the next query.
        /// </summary>
        class DependentBatch
        {
            public Guid? LastDebtorId { get; set; }
            public Dictionary<Guid, string> DataBatch { get; set; }
            public DependentBatch()
            {
                DataBatch = new Dictionary<Guid, string>();
            }
        }
        #endregion
    }
}
