using System.Xml.Serialization;

namespace GALRIRIX.GARTARO.Search
{
    public class SettingsSearch
    {


        /// <summary>
        /// Количество строк для поиска
        /// </summary>
        public const int MAX_COUNT = 100;

        /// <summary>
        /// Каталог с файл-картами
        /// </summary>
        public string DirFM { get; set; }
        /// <summary>
        /// Каталог с индексами
        /// </summary>
        public string DirIndex { get; set; }
    }
}
