namespace GALRIRIX.Economic.Subjects
{
    /// <summary>
    /// Генератор идентификаторов импортируемых записей очередной порции файла.
    /// </summary>
    public class IDgenerator
    {
        public string FileName { get; private set; }

        public IDgenerator(string fileName)
        {
            FileName = fileName;
        }
    }
}
