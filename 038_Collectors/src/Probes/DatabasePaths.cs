using Microsoft.Win32;
using System;
using System.IO;
using System.Xml;

namespace Probes
{
    /// <summary>
    /// Resolves install, database and file-manager paths from the settings file first, then fixed
    /// defaults.
    /// </summary>
    public class DatabasePaths
    {
        /// <summary>
        /// Получение пути к Помощнику арбитражного управляющего 
        /// </summary>
        public string amapath
        {
            get
            {
                // GetValue returns null when the key is missing, so the result falls back to an
                // empty string.
                return (Microsoft.Win32.Registry.GetValue(
                    @"HKEY_LOCAL_MACHINE\SOFTWARE\EvriNex\Помощник Арбитражного Управляющего\1.0\",
                    "InstallRoot", String.Empty) ?? String.Empty).ToString();
            }
        }

        /// <summary>
        /// Получение информации из файла настроек
        /// </summary>
        /// <param name="field">Имя поля XML</param>
        /// <returns>Значение поля</returns>
        private string ReadSetting(string field)
        {
            // Throws if APPDATA is unset, because Path.Combine rejects null.
            var configPath =
                Path.Combine(Environment.GetEnvironmentVariable("APPDATA"), @"EvvoTo\GARTARO\settings.config");
            if (!File.Exists(configPath)) return null;
            var aSettings = new XmlDocument();
            aSettings.Load(configPath);
            // Only the first element with this tag anywhere in the document is used; missing tag
            // gives null.
            var node = aSettings.GetElementsByTagName(field).Item(0);
            if (node != null) return node.InnerText;
            return null;
        }

        /// <summary>
        /// Получение пути к базе данных из настроек системы
        /// </summary>
        /// <returns></returns>
        private string GetDefaultDatabasePath()
        {
            // The database in the public Documents folder wins over the one under the install
            // root.
            var amadbPath = Path.Combine(Environment.GetEnvironmentVariable("PUBLIC"),
                                             @"Documents\ПАУ\gartaro.mdb");
            if (File.Exists(amadbPath))
                return amadbPath;
            // With no install root in the registry this yields the relative path "gartaro.mdb".
            return Path.Combine(amapath, "gartaro.mdb");
        }

        /// <summary>
        /// Получение пути к директории, где находится база данных
        /// </summary>
        /// <returns>Путь, где в настоящее время находится Помощник Арбитражного Управляющего</returns>
        private string GetDatabaseDirectory()
        {
            var p = amadb;
            // GetParent of a bare file name like "gartaro.mdb" returns the current directory.
            return Directory.GetParent(p).FullName;
        }

        //Если не получилось в Manage Directories прочитать настройку DBPATH
        /// <summary>
        /// Поиск файла базы данных
        /// </summary>
        /// <returns>Путь к базе данных</returns>
        public string amadb
        {
            get
            {
                var r = ReadSetting("DBPATH");
                // An empty DBPATH value counts as unset and falls back to the default search.
                if (!String.IsNullOrEmpty(r))
                {
                    return r;
                }
                return GetDefaultDatabasePath();
            }
        }
        
        //Если не получилось в Manage Directories прочитать настройку FMPATH
        /// <summary>
        /// Путь к директории файлового менеджера
        /// </summary>
        /// <returns>Путь к директории</returns>
        public string amafm
        {
            get
            {
                var r = ReadSetting("FMPATH");
                // With no FMPATH the file manager is assumed to sit beside the database file.
                if (!String.IsNullOrEmpty(r))
                {
                    return r;
                }
                return GetDatabaseDirectory();
            }
        }
    }
}
