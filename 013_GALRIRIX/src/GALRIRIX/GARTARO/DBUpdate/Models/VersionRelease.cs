using System;

namespace GALRIRIX.GARTARO.DBUpdate.Models
{
    /// <summary>
    /// Класс данных о релизе 
    /// </summary>
    public class VersionRelease
    {
        /// <summary>
        /// Версия БД
        /// </summary>
        public GARTAROVersion DBVersion
        {
            get { return dbVersion; }
        }

        /// <summary>
        /// Имя скрипта обновления на эту версию
        /// </summary>
        public string NameScript
        {
            get { return nameScript; }
        }

        /// <summary>
        /// Версия приложения
        /// </summary>
        public GARTAROVersion APPVersion
        {
            get { return appVersion; }
        }

        /// <summary>
        /// Дата релиза
        /// </summary>
        public DateTime DateRelease
        {
            get { return dateRelease; }
        }

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="appVersion">версия приложения</param>
        /// <param name="dateRelease">дата релиза</param>      
        /// <param name="toVersion">версия БД</param>  
        /// <param name="nameScript">Имя скрипта обновления на эту версию</param>  
        public VersionRelease(GARTAROVersion appVersion, DateTime dateRelease, GARTAROVersion toVersion, string nameScript)
        {
            // Every value is stored as given. Null versions or a null script name are not checked
            // here.
            this.appVersion = appVersion;
            this.dateRelease = dateRelease;
            this.dbVersion = toVersion;
            this.nameScript = nameScript;
        }

        /// <summary>
        /// Версия БД
        /// </summary>
        private readonly GARTAROVersion dbVersion = null;

        /// <summary>
        /// Имя скрипта обновления на эту версию
        /// </summary>
        private readonly string nameScript;

        /// <summary>
        /// Версия приложения
        /// </summary>       
        private readonly GARTAROVersion appVersion = null;

        /// <summary>
        /// Дата релиза
        /// </summary>       
        private readonly DateTime dateRelease = DateTime.MinValue;
    }
}
