namespace GALRIRIX.GARTARO.DBUpdate.Models
{
    /// <summary>
    /// Настройка подключения к PostgreSQL
    /// </summary>
    public class PostgreSQLSetting
    {
        /// <summary>
        /// Сервер
        /// </summary>
        public string Server { get; set; } = string.Empty;

        /// <summary>
        /// Порт
        /// </summary>
        public int Port { get; set; } = 0;

        /// <summary>
        /// База данных
        /// </summary>
        public string Database { get; set; } = string.Empty;

        /// <summary>
        /// Имя пользователя
        /// </summary>
        public string Username { get; set; } = string.Empty;

        /// <summary>
        /// Пароль пользователя
        /// </summary>
        public string Password { get; set; } = string.Empty;

        /// <summary>
        /// Признак использования шифрования
        /// </summary>
        public bool SSL { get; set; } = false;

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="pgServer"></param>
        /// <param name="pgPort"></param>
        /// <param name="pgDbName"></param>
        /// <param name="pgDbUser"></param>
        /// <param name="pgDbPass"></param>
        /// <param name="pgSSL"></param>
        public PostgreSQLSetting(string pgServer, int pgPort, string pgDbName, string pgDbUser, string pgDbPass, bool pgSSL = false)
        {
            // The values are stored exactly as given, with no validation. Port stays as passed,
            // including zero.
            this.Server = pgServer;
            this.Port = pgPort;
            this.Database = pgDbName;
            this.Username = pgDbUser;
            this.Password = pgDbPass;
            this.SSL = pgSSL;
        }
    }
}
