namespace GALRIRIX.SROExpert.Client
{
	/// <summary>
	/// Класс описывает файл документа
	/// </summary>
	public class FileDocument
	{
		/// <summary>Имя файла</summary>
		public string  Name = string.Empty;
		/// <summary>Путь к файлу</summary>
		public string  Path = string.Empty;
		
		/// <summary>
		/// Конструктор по умолчанию
		/// </summary>
		public FileDocument() {}
	}
}
