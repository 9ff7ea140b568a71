using System.Text;
using System.Xml;
using System.Xml.Serialization;
using System.IO;

namespace GALRIRIX.Economic.Import.CSVTools
{
    /// <summary>
    /// Свойства CSV файла
    /// </summary>
    public struct CSVProperties
    {
        /// <summary>
        /// Символы-разделители
        /// </summary>
        public char Delimiter;
        /// <summary>
        /// Кодировка
        /// </summary>
        public string Encoding;
        /// <summary>
        /// Начинать с строки номер...
        /// </summary>
        public int StartWithLineNumber;
        /// <summary>
        /// Считать последовательные разделители одним
        /// </summary>
        public bool FloodDelimiter;
        /// <summary>
        /// Чем заканчиваются строки
        /// </summary>
        public char EndString;
        /// <summary>
        /// Ширина колонки
        /// </summary>
        public int WidthColumn;
        /// <summary>
        /// Столбцы с разделителями
        /// </summary>
        public bool WithDelimiter;

        private static XmlSerializer xSer = new XmlSerializer(typeof(CSVProperties));

        /// <summary>
        /// Чтение свойств из файла Xml
        /// </summary>
        /// <param name="fname">Имя файла</param>
        /// <returns>Заполненная структура</returns>
        static public CSVProperties ReadFromXmlFile(string fname)
        {
            // A missing file gives a default struct: no delimiter, null encoding and line number
            // zero, which the Import setters then map to their own fallbacks.
            if (!File.Exists(fname))
                return new CSVProperties();
            using (StreamReader sR = new StreamReader(fname))
            {
                try
                {
                    // DTDs are refused and no external resolver is used, so the settings file
                    // cannot pull in outside entities.
                    XmlReaderSettings settings = new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null };
                    using (XmlReader xR = XmlReader.Create(sR, settings))
                    {
                        // Any failure to read or deserialize is swallowed and yields the same
                        // default struct as a missing file.
                        return (CSVProperties)xSer.Deserialize(xR);
                    }
                }
                catch
                {
                    return new CSVProperties();
                }
            }
        }

        /// <summary>
        /// Запись свойств в Xml файл
        /// </summary>
        /// <param name="fname">Имя фалйла</param>
        public void WriteToXmlFile(string fname)
        {
            // StreamWriter overwrites an existing file rather than appending.
            using (StreamWriter sW = new StreamWriter(fname))
            {
                xSer.Serialize(sW, this);
            }
        }
    }
}
