namespace GALRIRIX.GARTARO.DBUpdate.UserDataExchangeOptionsUpdate
{
    using log4net;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using GALRIRIX.GARTARO.Data;
    using global::GARTARO.Domain;
    using GALRIRIX.GARTARO.Model.DataExchange;
    /// <summary>
    /// Moves the per-column exchange flags of UserList into the JSON column data_exchange_settings
    /// and then drops those columns.
    /// </summary>
    public class UserDataExchangeOptionsUpdate
    {
        /// <summary>
        /// Обновление пользовательских настроек обмена данными.
        /// </summary>
        /// <param name="versionDB">Текущая версия БД</param>
        /// <param name="oleDbConnection">Объект подключения к баз данных</param>
        /// <param name="updateTrans">Объект транзакции</param>
        public static void UpdateDataExchangeSettings3130(Version versionDB, IDbConnection oleDbConnection, IDbTransaction updateTrans)
        {
            // пользовательских настроек обмена данными для версии 3.130
            if (versionDB.Major == 3 && versionDB.Minor == 130 && versionDB.Build < 0)
            {
                var dataExchangeUpdate = new UserDataExchangeOptionsUpdate();
                dataExchangeUpdate.Update(oleDbConnection, updateTrans);
            }
        }

        /// <summary>
        /// Order matters: every user's settings are read and written to JSON before the source
        /// columns are dropped.
        /// </summary>
        public void Update(IDbConnection conn, IDbTransaction tr)
        {
            IDataReader reader = null;
            try
            {
                // All rows are read first so the reader is closed before the UPDATE commands run
                // on the same connection.
                var settingsValues = GetDefaultValue(conn, tr);

                foreach (var item in settingsValues.Keys)
                {
                    UpdateDataExchangeSettings(conn, tr, item, settingsValues[item]);
                }

                // The drops run on the same transaction as the updates; whether DDL is rolled back
                // together with them depends on the database.
                DeleteOldColumns(conn, tr);
            }
            catch (Exception ex)
            {
                if (reader != null && !reader.IsClosed) reader.Close();
                throw new BOException("Ошибка при обновлении настроек обмена данными", ex);
            }
        }

        /// <summary>
        /// Метод возвращает настройки обмена, собранные из колонок таблицы пользователей.
        /// </summary>
        /// <param name="conn">Объект подключения к БД</param>
        /// <param name="tr">Объект транзакции</param>
        /// <returns>Словарь, содержащий идентификаторы 
        /// пользователей и их настройки обмена.</returns>
        private Dictionary<Guid, string> GetDefaultValue(IDbConnection conn, IDbTransaction tr)
        {
            IDataReader reader = null;
            Dictionary<Guid, string> settingsValues = new Dictionary<Guid, string>();
            
            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    // SELECT * reads every user row, including rows whose flags are NULL.
                    cmd.CommandText = "SELECT * FROM UserList";
                    cmd.Transaction = tr;
                    using (reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            UserDataExchangeSettings settings = new UserDataExchangeSettings();
                            // A NULL column value (DBNull) leaves the default value of the
                            // settings object in place.
                            if (!(reader["download_efrsb_messages"] is DBNull)) settings.DownloadEfrsbMessage = (bool)reader["download_efrsb_messages"];
                            if (!(reader["send_court_dates_to_google_calendar"] is DBNull)) settings.SendCourtDatesToGoogleCalendar = (bool)reader["send_court_dates_to_google_calendar"];
                            if (!(reader["should_save_claims"] is DBNull)) settings.ShouldSaveClaims = (bool)reader["should_save_claims"];
                            if (!(reader["skip_claims_without_contact_data"] is DBNull)) settings.SkipClaimsWithoutContactData = (bool)reader["skip_claims_without_contact_data"];
                            // GetCourtDates and SaveCourtDocs have no source column and are
                            // switched on for every user.
                            settings.GetCourtDates = true;
                            settings.SaveCourtDocs = true;
                            Guid userId = (Guid)reader["user_id"];
                            string data_exchange_settings = DataExchangeSettingsSerializer.SerializeSettings(settings);
                            // Add throws on a duplicate user_id.
                            settingsValues.Add(userId, data_exchange_settings);
                        }
                        reader.Close();
                    }
                }
                return settingsValues;
            }
            catch (Exception ex)
            {
                if (reader != null && !reader.IsClosed) reader.Close();
                throw new BOException("Произошла ошибка при получении пользовательских настроек обмена данных", ex);
            }
        }

        /// <summary>
        /// Изменение настроек обмена для выбранного пользователя.
        /// </summary>
        /// <param name="conn">Объект подключения к БД</param>
        /// <param name="tr">Объект транзакции</param>
        /// <param name="userId">Идентификатор пользователя.</param>
        /// <param name="settings">Сериализованные настройки <see cref="UserDataExchangeSettings"/>.</param>
        private void UpdateDataExchangeSettings(IDbConnection conn, IDbTransaction tr, Guid userId, string settings)
        {
            string sql = "UPDATE UserList SET data_exchange_settings = @data_exchange_settings WHERE user_id=@user_id";

            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {

                    cmd.CommandText = sql;
                    cmd.Transaction = tr;
                    cmd.AddWithValue("@data_exchange_settings", settings);
                    cmd.AddWithValue("@user_id", userId);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при обновлении пользовательских настроек обмена данных", ex);
            }
        }

        /// <summary>
        /// Удаление устаревших колонок пользовательских настроек обмена данными.
        /// </summary>
        /// <param name="conn">Объект подключения к БД</param>
        /// <param name="tr">Объект транзакции</param>
        private void DeleteOldColumns(IDbConnection conn, IDbTransaction tr)
        {
            // Each column is dropped by its own statement; a column that is already missing makes
            // that statement fail and aborts the step.
            DeleteShouldSaveClaimsColumn(conn, tr);
            DeleteSendCourtDatesToGoogleCalendarColumn(conn, tr);
            DeleteSkipClaimsWithoutContactDataColumn(conn, tr);
            DeleteDownloadEfrsbMessageColumn(conn, tr);
        }

        /// <summary>
        /// Удаление колонки should_save_claims из таблицы UserList.
        /// </summary>
        /// <param name="conn">Объект подключения к БД</param>
        /// <param name="tr">Объект транзакции</param>
        private void DeleteShouldSaveClaimsColumn(IDbConnection conn, IDbTransaction tr)
        {
            using (IDbCommand cmd = conn.CreateCommand())
            {
                cmd.CommandText = "ALTER TABLE UserList DROP COLUMN should_save_claims;";
                cmd.Transaction = tr;
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Удаление колонки send_court_dates_to_google_calendar из таблицы UserList.
        /// </summary>
        /// <param name="conn">Объект подключения к БД</param>
        /// <param name="tr">Объект транзакции</param>
        private void DeleteSendCourtDatesToGoogleCalendarColumn(IDbConnection conn, IDbTransaction tr)
        {
            using (IDbCommand cmd = conn.CreateCommand())
            {
                cmd.CommandText = "ALTER TABLE UserList DROP COLUMN send_court_dates_to_google_calendar;";
                cmd.Transaction = tr;
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Удаление колонки skip_claims_without_contact_data из таблицы UserList.
        /// </summary>
        /// <param name="conn">Объект подключения к БД</param>
        /// <param name="tr">Объект транзакции</param>
        private void DeleteSkipClaimsWithoutContactDataColumn(IDbConnection conn, IDbTransaction tr)
        {
            using (IDbCommand cmd = conn.CreateCommand())
            {
                cmd.CommandText = "ALTER TABLE UserList DROP COLUMN skip_claims_without_contact_data;";
                cmd.Transaction = tr;
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Удаление колонки download_efrsb_messages из таблицы UserList.
        /// </summary>
        /// <param name="conn">Объект подключения к БД</param>
        /// <param name="tr">Объект транзакции</param>
        private void DeleteDownloadEfrsbMessageColumn(IDbConnection conn, IDbTransaction tr)
        {
            using (IDbCommand cmd = conn.CreateCommand())
            {
                cmd.CommandText = "ALTER TABLE UserList DROP COLUMN download_efrsb_messages;";
                cmd.Transaction = tr;
                cmd.ExecuteNonQuery();
            }
        }
    }
}
