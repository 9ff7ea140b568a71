using System;
using System.ComponentModel.Design;
using System.Data.OleDb;


namespace GALRIRIX.SyncData
{
    /// <summary>
    /// Расширенные функции классов System.DateTime и System.String
    /// </summary>
    public static class MyExtensions
    {
        /// <summary>
        /// Приводит отображения даты и времени к единому виду
        /// </summary>
        /// <param name="date"></param>
        /// <returns></returns>
        public static string ToStringDateAndTime(this DateTime date)
        {
            // Fixed format with a 24-hour clock and no seconds, e.g. 05.03.2020 14:07.
            return date.ToString("dd.MM.yyyy HH:mm");
        }

        /// <summary>
        /// Сравнение строк без учета регистра
        /// </summary>
        /// <param name="text1">Строка 1</param>
        /// <param name="text">Строка 2</param>
        /// <returns>Результат сравения</returns>
        public static bool CompareNoCase(this string text1, string text)
        {
            // Case-insensitive comparison using the current culture.
            return String.Compare(text1, text, true) == 0;
        }
    }

    /// <summary>
    /// Исключения объектов синхронизации
    /// </summary>
    public class SyncException : Exception
    {
        public SyncException()
        { }
        public SyncException(string message)
            : base(message)
        { }
    }

    /// <summary>
    /// Исключение при попытки синхронизировать разные базы данных
    /// </summary>
    public class SyncExceptionDiffDatabases : SyncException
    {
        /// <summary>
        /// Thrown when a replica belongs to a different main database.
        /// </summary>
        public SyncExceptionDiffDatabases() : base("Автономная база была создана от другой основной базы") { }
    }
}
