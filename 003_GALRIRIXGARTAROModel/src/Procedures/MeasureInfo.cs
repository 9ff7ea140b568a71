using System;
using System.Collections.Generic;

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

        /// <summary>
        /// Номер в списке мер (по порядку показа)
        /// </summary>
        public int Номер { get; set; }

        /// <summary>
        /// Исходящее письмо, которым принята мера (из делопроизводства): его номер и дата, id и получатель
        /// </summary>
        public string ДанныеОбИсходящем { get; set; }

        public Guid IDИсходящего { get; set; }

        public string НаименованиеПолучателя { get; set; }

        /// <summary>
        /// Входящие ответы на исходящее письмо
        /// </summary>
        public List<MeasureMailReply> Входящие { get; set; }

        #endregion
    }
}
