namespace GALRIRIX.GARTARO.Model.DataExchange
{
    /// <summary>
    /// Пользовательские настройки обмена данными (колонка data_exchange_settings таблицы
    /// UserList); страница настроек обмена читает и пишет их под этими же именами.
    /// </summary>
    public class UserDataExchangeSettings
    {
        public bool GetCourtDates { get; set; }
        public bool SaveCourtDocs { get; set; }
        public bool AddEfirOutcomes { get; set; }
        public bool DownloadEfrsbMessage { get; set; }
        public bool SendCourtDatesToGoogleCalendar { get; set; }
        public bool ShouldSaveClaims { get; set; }
        public bool SkipClaimsWithoutContactData { get; set; }
        public bool DeleteContentAfterSync { get; set; }
        public string ContentSyncPath { get; set; }
        public bool SendKmForBidding { get; set; }
        public bool LoadControlPersons { get; set; }

        /// <summary>
        /// Фоновое обновление данных: полное (в период суток с BackgroundFullStartTime по
        /// BackgroundFullFinishTime, время вида "22:00") и без конфликтов (раз в
        /// BackgroundWithoutConflictInterval секунд).
        /// </summary>
        public bool IsUseBackground { get; set; }
        public bool IsUseBackgroundFull { get; set; }
        public string BackgroundFullStartTime { get; set; }
        public string BackgroundFullFinishTime { get; set; }
        public bool IsUseBackgroundWithoutConflict { get; set; }
        public int BackgroundWithoutConflictInterval { get; set; }
    }
}
