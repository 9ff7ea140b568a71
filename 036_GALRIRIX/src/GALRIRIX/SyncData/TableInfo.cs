/*
 * Describes a table with a name, two titles, a Gender, optional extra key arrays and a log flag.
 * The constructor sets every property, and each one stays publicly settable afterwards.
 */
namespace GALRIRIX.SyncData
{
    public class TableInfo
    {
        public string Name { get; set; }

        public string TitleOne { get; set; }

        public string TitleMany { get; set; }

        public Gender Gender { get; set; }

        public bool WriteInLog { get; set; }

        /// <summary>
        /// A jagged array that stays null when the constructor gets no additional_keys argument.
        /// </summary>
        public string[][] AdditionalKeys { get; set; }

        /// <summary>
        /// Описание таблицы.
        /// </summary>
        /// <param name="name"></param>
        /// <param name="title_one"></param>
        /// <param name="title_many"></param>
        /// <param name="gender"></param>
        /// <param name="additional_keys"></param>
        /// <param name="write_in_log"></param>
        public TableInfo(string name, string title_one, string title_many, Gender gender, string[][] additional_keys = null, bool write_in_log = true)
        {
            Name = name;
            TitleOne = title_one;
            TitleMany = title_many;
            Gender = gender;
            AdditionalKeys = additional_keys;
            // Defaults to true when the caller omits write_in_log.
            WriteInLog = write_in_log;
        }
    }
}
