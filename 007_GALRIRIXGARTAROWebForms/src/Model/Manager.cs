using System;

namespace GALRIRIX.GARTARO.WebForms.Model
{
    /// <summary>
    /// Сведения об арбитражном управляющем
    /// </summary>
    public class Manager
    {
        /// <summary>Id строки арбитражного управляющего</summary>
        public Guid Id { get; set; }
        /// <summary>
        /// Имя физ. лица
        /// </summary>
        public string FirstName { get; set; }

        /// <summary>
        /// Фамилия физ. лица
        /// </summary>
        public string LastName { get; set; }

        /// <summary>
        /// Отчество физ. лица
        /// </summary>
        public string MiddleName { get; set; }

        /// <summary>
        /// Пол физ. лица: true - мужской, false - женский
        /// </summary>
        public bool Sex { get; set; }
        
        /// <summary>
        /// Адрес регистрации арбитражного управляющего
        /// </summary>
        public Address JuradicalAddress { get; set; }

        /// <summary>
        /// Почтовый адрес для корреспонденции
        /// </summary>
        public string PostAddress { get; set; }

        /// <summary>
        /// Серия паспорта
        /// </summary>
        public string PassportSeries { get; set; }
        /// <summary>
        /// Номер паспорта
        /// </summary>
        public string PassportNumber { get; set; }
        /// <summary>
        /// Кем выдан паспорт
        /// </summary>
        public string PassportGiverBy { get; set; }

        /// <summary>
        /// ИНН управляющего
        /// </summary>
        public string Inn { get; set; }

        /// <summary>
        /// Сокращенное наименование СРО
        /// </summary>
        public string SroName { get; set; }

        /// <summary>
        /// Адрес местонахождения СРО
        /// </summary>
        public string SroAddress { get; set; }

        /// <summary>
        /// Регистрационный номер СРО
        /// </summary>
        public string SroNumber { get; set; }
    }
}
