namespace GALRIRIX.GARTARO.Model.DataExchange
{
    /// <summary>
    /// Настройки обмена данными для регистрируемой процедуры: пользовательские настройки и
    /// согласие на передачу данных в Bankro.TECH и на витрину данных (страница шлёт их JSON).
    /// </summary>
    public class DataExchangeSettingsExtended : UserDataExchangeSettings
    {
        public bool BankroTechAccept { get; set; }
        public bool DatamartAccept { get; set; }
    }
}
