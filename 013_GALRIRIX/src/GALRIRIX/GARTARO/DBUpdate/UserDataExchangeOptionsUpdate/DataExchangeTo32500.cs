namespace GALRIRIX.GARTARO.DBUpdate.UserDataExchangeOptionsUpdate
{
    using log4net;
    using Newtonsoft.Json;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Text;
    using GALRIRIX.GARTARO.Data;

    /// <summary>
    /// Класс перехода на GARTARO версии 3.250
    /// </summary>
    public class DataExchangeTo32500
    {
        private static ILog _logger = log4net.LogManager.GetLogger(typeof(DataExchangeTo32500));

        /// <summary>
        /// Объект подключения к базе данных.
        /// </summary>
        IDbConnection _connection;

        /// <summary>
        /// Объект транзакции базы данных.
        /// </summary>
        IDbTransaction _transaction;

        /// <summary>
        /// Конструктор класса обновления настроек обмена сообщений
        /// </summary>
        /// <param name="conn">Объект подключения к базе данных</param>
        /// <param name="updateTrans">Объект транзакции</param>
        public DataExchangeTo32500(IDbConnection conn, IDbTransaction updateTrans)
        {
            _connection = conn;
            _transaction = updateTrans;
        }

        /// <summary>
        /// Обновление пользовательских настроек обмена данными.
        /// </summary>
        /// <param name="versionDb">Текущая версия БД</param>
        /// <param name="conn">Объект подключения к баз данных</param>
        /// <param name="updateTrans">Объект транзакции</param>
        public static void UpdateDataExchangeSettings32500(Version versionDb, IDbConnection conn, IDbTransaction updateTrans)
        {
            // пользовательских настроек обмена данными для версии 3.250
            if (versionDb.Major == 3 && versionDb.Minor == 250 && versionDb.Build < 0)
            {
                // versionDb is the release this pass brings the database to (DBUpdate passes each
                // pending release of its list, not the stored version), so this runs once on the
                // way from 3.240 or older to 3.250; that release has no build part (Build is -1),
                // and the 3.250.1 pass skips this step.
                DataExchangeTo32500 updater = new DataExchangeTo32500(conn, updateTrans);
                // The updater reuses the caller's connection and transaction, so its reads and
                // writes commit or roll back together with the rest of the upgrade.
                updater.Update();
            }
        }

        /// <summary>
        /// Обновление пользовательских настроек обмена данными.
        /// </summary>
        public void Update()
        {
            try
            {
                // The logged range "3.240 -- 3.250" is just a label and does not take part in the
                // version check.
                _logger.InfoFormat("Начало обновления пользовательских настроек обмена данных {0}", "3.240 -- 3.250");

                // Every row is read into memory before the first UPDATE, so the reader is closed
                // and the connection is free for the update commands.
                var settingsValues = GetDataExchangeSettings();

                foreach (var item in settingsValues.Keys)
                {
                    // Keys missing from the stored JSON keep the constructor defaults, and keys
                    // this class does not know are dropped on save, so the class must list every
                    // property still in use.
                    ExchangeOptions32500 settings = Newtonsoft.Json.JsonConvert.DeserializeObject<ExchangeOptions32500>(settingsValues[item]);
                    // JsonConvert returns null for JSON text that is the literal null or empty;
                    // such users get a fully default settings object.
                    if (settings is null)
                    {
                        settings = new ExchangeOptions32500();
                    }
                    // The new option is switched on for every user; SendKmForBidding, set by the
                    // 3.230 step, keeps its stored value because the property is listed here.
                    settings.LoadControlPersons = true;
                    // The whole object is written back, so the rewritten JSON has every property
                    // of ExchangeOptions32500.
                    string data_exchange_settings = Newtonsoft.Json.JsonConvert.SerializeObject(settings);
                    UpdateDataExchangeSettings(item, data_exchange_settings);
                }
                _logger.InfoFormat("Окончание обновления пользовательских настроек обмена данных {0}", "3.240 -- 3.250");
            }
            catch (Exception ex)
            {
                // Any failure, including malformed JSON in a single row, aborts the whole step,
                // and the original exception is kept as the inner exception.
                throw new Exception("Произошла ошибка при обновлении настроек обмена данных.", ex);
            }
        }

        /// <summary>
        /// Метод возвращает настройки обмена пользователей.
        /// </summary>
        /// <returns>Словарь, содержащий идентификаторы 
        /// пользователей и их настройки обмена.</returns>
        private Dictionary<Guid, string> GetDataExchangeSettings()
        {
            // Keyed by user_id; Add throws on a duplicate user_id, which would abort the step.
            Dictionary<Guid, string> settingsValues = new Dictionary<Guid, string>();

            StringBuilder sb = new StringBuilder();
            sb.Append("SELECT user_id, data_exchange_settings FROM UserList ");
            // Rows with NULL settings are skipped and keep NULL.
            sb.Append("WHERE data_exchange_settings IS NOT NULL");

            try
            {
                using (IDbCommand cmd = _connection.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    // The command must join the caller's transaction; providers such as SqlClient
                    // refuse to run a command on a connection that has a pending transaction
                    // unless it is attached.
                    cmd.Transaction = _transaction;
                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            KeyValuePair<Guid, string> settings = ReadDataFromDataReader(reader);
                            settingsValues.Add(settings.Key, settings.Value);
                        }
                    }
                }
                return settingsValues;
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при получении пользовательских настроек обмена данных.", ex);
            }
        }

        /// <summary>
        /// Изменение настроек обмена для выбранного пользователя.
        /// </summary>
        /// <param name="userId">Идентификатор пользователя.</param>
        /// <param name="settings">Настройки обмена в формате JSON.</param>
        private void UpdateDataExchangeSettings(Guid userId, string settings)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("UPDATE UserList SET data_exchange_settings=@data_exchange_settings ");
            sb.Append("WHERE user_id = @user_id");

            try
            {
                using (IDbCommand cmd = _connection.CreateCommand())
                {
                    cmd.CommandText = sb.ToString();
                    cmd.Transaction = _transaction;
                    AddParameter(cmd, "@data_exchange_settings", DbType.String, settings);
                    AddParameter(cmd, "@user_id", DbType.Guid, userId);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при сохранении пользовательских настроек обмена данных.", ex);
            }
        }

        /// <summary>
        /// Получение данных об идентификаторе пользователя и его настройках обмена.
        /// </summary>
        /// <param name="reader">Объект <see cref="IDataReader"/>.</param>
        /// <returns>Пара с информацией об идентификаторе пользователя и его насройках.</returns>
        private KeyValuePair<Guid, string> ReadDataFromDataReader(IDataReader reader)
        {
            Guid userId = reader.GetGuid(0);
            // GetString throws on NULL, which the IS NOT NULL filter in the query rules out.
            string settings = reader.GetString(1);
            return new KeyValuePair<Guid, string>(userId, settings);
        }

        /// <summary>
        /// Метод добавления параметра в запрос SQL.
        /// </summary>
        /// <param name="cmd">Объект <see cref="IDbCommand"/>.</param>
        /// <param name="parameterName">Имя параметра.</param>
        /// <param name="dbType">Тип параметра.</param>
        /// <param name="settings">Значение параметра.</param>
        private void AddParameter(IDbCommand cmd, string parameterName, DbType dbType, object settings)
        {
            IDbDataParameter param = cmd.CreateParameter();
            param.ParameterName = parameterName;
            param.DbType = dbType;
            param.Value = settings;
            cmd.Parameters.Add(param);
        }

        /// <summary>
        /// Класс для хранения настроек до версии 3.250.
        /// </summary>
        private class ExchangeOptions32500
        {
            /// <summary>
            /// Начальное время полной синхронизации
            /// </summary>
            private const string BackgroundFullStartTimeDefaultValue = "02:00";

            /// <summary>
            /// Конечное время полной синхронизации
            /// </summary>
            private const string BackgroundFullFinishTimeDefaultValue = "04:00";

            /// <summary>
            /// Сохранять в GARTARO заявления по делам ЕФРСБ
            /// </summary>
            public bool ShouldSaveClaims { get; set; }

            /// <summary>
            /// Пропускать заявления без контактных данных
            /// </summary>
            public bool SkipClaimsWithoutContactData { get; set; }

            /// <summary>
            /// Отправлять события по делу в Google Calendar.
            /// </summary>
            public bool SendCourtDatesToGoogleCalendar { get; set; }

            /// <summary>
            /// Загружать сообщения ЕФРСБ.
            /// </summary>
            public bool DownloadEfrsbMessage { get; set; }

            /// <summary>
            /// Добавить сообщения из ЕФИР в ЭД АУ / ВС.
            /// </summary>
            public bool AddEfirOutcomes { get; set; }

            /// <summary>
            /// Загружать заседания.
            /// </summary>
            public bool GetCourtDates { get; set; }

            /// <summary>
            /// Загружать приложения к заседаниям.
            /// </summary>
            public bool SaveCourtDocs { get; set; }

            /// <summary>
            /// Флаг того видел ли пользователь окно с приглашением отправки коммерческих предложений.
            /// </summary>
            public bool HaveSeenOffertsForm { get; set; }

            /// <summary>
            /// Использовать фоновую синхронизацию.
            /// </summary>
            public bool IsUseBackground { get; set; }

            /// <summary>
            /// Использовать фоновую быструю синхронизацию.
            /// </summary>
            public bool IsUseBackgroundWithoutConflict { get; set; }

            /// <summary>
            /// Интервал быстрой синхронизации.
            /// </summary>
            public int BackgroundWithoutConflictInterval { get; set; }

            /// <summary>
            /// Использовать полную синхронизацию.
            /// </summary>
            public bool IsUseBackgroundFull { get; set; }

            /// <summary>
            /// Время для полной синхронизации (начальное).
            /// </summary>
            public string BackgroundFullStartTime { get; set; }

            /// <summary>
            /// Время для полной синхронизации (конечное).
            /// </summary>
            public string BackgroundFullFinishTime { get; set; }

            /// <summary>
            ///  Удалить материалы
            /// </summary>
            public bool DeleteContentAfterSync { get; set; }

            /// <summary>
            /// Путь к директории и к материалам. 
            /// </summary>
            public string ContentSyncPath { get; set; }

            /// <summary>
            /// Отправлять фирмам КМ для торгов
            /// </summary>
            public bool SendKmForBidding { get; set; }

            /// <summary>
            /// Загружать подконтрольные лица
            /// </summary>
            public bool LoadControlPersons { get; set; }

            /// <summary>
            /// Конструктор класса <see cref="ExchangeOptions32500"/>.
            /// </summary>
            public ExchangeOptions32500()
            {
                // These defaults apply both to keys missing from stored JSON and to rows whose
                // JSON deserializes to null.
                this.SkipClaimsWithoutContactData = true;
                this.ShouldSaveClaims = true;
                this.DownloadEfrsbMessage = true;
                this.AddEfirOutcomes = true;
                this.SendCourtDatesToGoogleCalendar = true;
                this.GetCourtDates = true;
                this.SaveCourtDocs = true;
                this.HaveSeenOffertsForm = false;
                this.IsUseBackground = false;
                this.IsUseBackgroundWithoutConflict = true;
                this.BackgroundWithoutConflictInterval = 3600;
                this.IsUseBackgroundFull = true;
                this.BackgroundFullStartTime = BackgroundFullStartTimeDefaultValue;
                this.BackgroundFullFinishTime = BackgroundFullFinishTimeDefaultValue;
                this.DeleteContentAfterSync = false;
                this.ContentSyncPath = string.Empty;
                this.SendKmForBidding = true;
                // True here as well as in Update, so new and existing settings both end up with
                // the option on.
                this.LoadControlPersons = true;
            }
        }
    }
}
