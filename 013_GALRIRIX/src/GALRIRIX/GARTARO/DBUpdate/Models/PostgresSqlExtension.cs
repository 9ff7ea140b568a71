/*
 * Creates a PostgreSQL backup of the database described by a PostgreSQLSetting through PGUtilsAPI,
 * writing it to filePath.
 */
using GALRIRIX.GARTARO.Data.CS.PGBackup;
using log4net;

namespace GALRIRIX.GARTARO.DBUpdate.Models
{
    /// <summary>
    /// Клас расширения параметров PostgreSQL
    /// </summary>
    public static class PostgresSqlExtension
    {
        #region Поля
        /// <summary>
        /// Логгер
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(typeof(PostgresSqlExtension));
        #endregion
        
        #region Методы расширения
        /// <summary>
        /// Создает резервную копию
        /// </summary>
        /// <param name="pgInfo"></param>
        /// <param name="filePath"></param>
        /// <param name="utilsFolder"></param>
        public static void MakeBackup(this PostgreSQLSetting pgInfo, string filePath, string utilsFolder, string backupLogPath = null)
        {
            var backup = new PGUtilsAPI();
            // Subscribed before Backup runs, so a log file created during the backup reaches
            // PgUtilsWorker.OnLogFileCreated.
            backup.LogFileCreated += PgUtilsWorker.OnLogFileCreated;
            try
            {
                log.Info("Запускаем утилиту создания резервной копии PostgreSQL");
                // The port is passed as text, and a failure reaches the caller after the finally
                // block.
                backup.Backup(filePath, pgInfo.Server, pgInfo.Port.ToString(), pgInfo.Database,
                    pgInfo.Username, pgInfo.Password, utilsFolder, backupLogPath);
                log.Info("Завершили создание резервной копии PostgreSQL");
            }
            finally
            {
                // Runs even when Backup throws, so the handler is never left attached to this
                // instance.
                backup.LogFileCreated -= PgUtilsWorker.OnLogFileCreated;
            }
        }
        #endregion
    }
}
