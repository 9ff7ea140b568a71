namespace GALRIRIX.ReportLib {
	/// <summary>
	/// Константы
	/// </summary>
	public sealed class Consts {
		/// <summary>
		/// Неразрывной пробел "&nbsp;"
		/// </summary>
		public const char	NBSP		= '\u00A0';
		/// <summary>
		/// Пустая строка
		/// </summary>
		public const string EMPTY		= "";
		/// <summary>
		/// Назначение даты
		/// </summary>
		public const string	DATE		= "«__» _____ 20__ г.";
		/// <summary>
		/// Назначение года
		/// </summary>
		public const string	YEAR		= "20__ г.";
		/// <summary>
		/// Назначение города
		/// </summary>
		public const string	CITY		= "г. ______";
		/// <summary>
		/// Тире 
		/// </summary>
		public const string DASH		= "-";
	
		/// <summary>
		/// Подчеркивание 2 символа
		/// </summary>
		public const string HRULE2		= "__";
		/// <summary>
		/// Подчеркивание 4 символа
		/// </summary>
		public const string HRULE4		= "____";
		/// <summary>
		/// Подчеркивание 8 символ
		/// </summary>
		public const string HRULE8		= "________";
		/// <summary>
		/// Подчеркивание 12 символов
		/// </summary>
		public const string HRULE12		= "____________";
		/// <summary>
		/// Подчеркивание 16 символов
		/// </summary>
		public const string HRULE16		= "________________";
		/// <summary>
		/// Подчеркивание 24 символа
		/// </summary>
		public const string HRULE24		= "________________________"; // 24
		/// <summary>
		/// Цвет выделения "#0000FF"
		/// </summary>
		public const string HIGHLIGHT	= "#0000FF";
		/// <summary>
		/// Шаблон даты времени
		/// </summary>
		public const string DATETIME	= "«__»_______________ г. в __ ч __ мин";
		
		/// <summary>
		/// Constants only; the private constructor prevents instances.
		/// </summary>
		private Consts() {}
	}
}
