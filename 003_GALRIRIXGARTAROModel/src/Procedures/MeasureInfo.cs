using System;

namespace GALRIRIX.GARTARO.Model.Procedures
{
    /// <summary>
    /// Measure taken during the procedure; the date is nullable, so a measure may be recorded
    /// before it has a date.
    /// </summary>
    public class MeasureInfo
    {
        #region [ Свойства ]

        /// <summary>
        /// Вид меры
        /// </summary>
        public string ВидМеры { get; set; }

        /// <summary>
        /// Принятая мера
        /// </summary>
        public string ПринятаяМера { get; set; }

        /// <summary>
        /// Дата принятой меры
        /// </summary>
        public DateTime? ДатаПринятойМеры { get; set; }

        /// <summary>
        /// Результат
        /// </summary>
        public string Результат { get; set; }

        /// <summary>
        /// Из делопроизводства
        /// </summary>
        public bool ИзДелопроизводства { get; set; }

        #endregion
    }
}
