namespace GALRIRIX.GARTARO.Model.Procedures
{
    /// <summary>
    /// Complaint against the manager: who filed it, the article, how it was considered, the
    /// decision and any later review. All values are free text, including the date.
    /// </summary>
    public class AppealItem
    {
        #region [ Свойства ]

        /// <summary>
        /// Сведения о заявителе
        /// </summary>
        public string СведенияОЗаявителе { get; set; }

        /// <summary>
        /// Содержание жалобы
        /// </summary>
        public string СодержаниеЖалобы { get; set; }

        /// <summary>
        /// Статья
        /// </summary>
        public string Статья { get; set; }

        /// <summary>
        /// Сведения о рассмотрении
        /// </summary>
        public string СведенияОРассмотрении { get; set; }

        /// <summary>
        /// Дата рассмотрения
        /// </summary>
        public string ДатаРассмотрения { get; set; }

        /// <summary>
        /// Номер документа по итогам рассмоения
        /// </summary>
        public string НомерДокументаПоИтогам { get; set; }

        /// <summary>
        /// Принятое решение
        /// </summary>
        public string ПриятоеРешение { get; set; }

        /// <summary>
        /// Сведения о пересмотре
        /// </summary>
        public string СведенияОПересмотре { get; set; }

        #endregion
    }
}
