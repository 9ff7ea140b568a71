using System;

namespace GALRIRIX.GARTARO.Model.Procedures
{
    /// <summary>
    /// Сведения о субсидиарной ответственности по процедуре (вкладка "Субсидиарка" карточки
    /// процедуры); их поля заполняет диалог, которым карточка их правит.
    /// </summary>
    public class SubsidiaryInfo
    {
        /// <summary>
        /// Контролирующее должника лицо, к которому предъявлено требование
        /// </summary>
        public string КонтролирующееЛицо { get; set; }

        /// <summary>
        /// Дата подачи заявления о привлечении к субсидиарной ответственности
        /// </summary>
        public DateTime? ДатаЗаявления { get; set; }

        /// <summary>
        /// Размер требования
        /// </summary>
        public decimal? СуммаТребования { get; set; }

        /// <summary>
        /// Дата судебного акта по заявлению
        /// </summary>
        public DateTime? ДатаСудебногоАкта { get; set; }

        /// <summary>
        /// Результат рассмотрения
        /// </summary>
        public string Результат { get; set; }
    }
}
