using System;

namespace GALRIRIX.GARTARO.Model
{
    /// <summary>
    /// One sold asset: name, sale date, contract number and amount; DateSold is non-nullable, so an
    /// unset value stays DateTime.MinValue.
    /// </summary>
    public class ItemListSoldInfo
    {
        #region [ Свойства ]

        /// <summary>
        /// Наименование имущества
        /// </summary>
        public string NameItem { get; set; }

        /// <summary>
        /// Дата продажи имущества
        /// </summary>
        public DateTime DateSold { get; set; }

        /// <summary>
        /// Номер контракта
        /// </summary>
        public string ContractNumber { get; set; }

        /// <summary>
        /// Сумма
        /// </summary>
        public double Summ { get; set; }

        #endregion
    }
}
