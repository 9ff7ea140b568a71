using System.Web.Script.Serialization;

namespace GALRIRIX.GARTARO.Model.DataExchange
{
    /// <summary>
    /// Переводит настройки обмена данными в JSON колонки data_exchange_settings и обратно.
    /// </summary>
    public static class DataExchangeSettingsSerializer
    {
        public static string SerializeSettings(UserDataExchangeSettings settings)
        {
            return new JavaScriptSerializer().Serialize(settings);
        }

        /// <summary>
        /// Пустая строка (настройки ещё не сохранялись) даёт настройки по умолчанию.
        /// </summary>
        public static UserDataExchangeSettings DeserializeSettings(string json)
        {
            if (string.IsNullOrEmpty(json)) return new UserDataExchangeSettings();
            return new JavaScriptSerializer().Deserialize<UserDataExchangeSettings>(json);
        }
    }
}
