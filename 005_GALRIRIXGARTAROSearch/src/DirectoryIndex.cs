using System.IO;

namespace GALRIRIX.GARTARO.Search
{
    public class DirectoryIndex
    {
        public SearchResultGroup Group { get; protected set; }
        /// <summary>
        /// Путь к директории
        /// </summary>
        public string Path { get; protected set; }
        /// <summary>
        /// Признак, что индексируются файлы
        /// </summary>
        public bool IsFile { get { return GetIsFile(Group); } }

        /// <summary>
        /// Информация о директории
        /// </summary>
        public DirectoryInfo Info
        {
            get
            {
                if (_info == null) _info = new DirectoryInfo(this.Path);
                return _info;
            }
        }

        private DirectoryInfo _info;

        public DirectoryIndex(SearchResultGroup group, string path)
        {
            Group = group;
            Path = path;
        }

        /// <summary>
        /// Возвращает тип группы
        /// </summary>
        /// <param name="group"></param>
        /// <returns></returns>
        public static bool GetIsFile(SearchResultGroup group)
        {
            return group == SearchResultGroup.Documents;
        }
    }
}
