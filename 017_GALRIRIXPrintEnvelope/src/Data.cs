using System;
using System.Collections;
using System.IO;
using System.Windows.Forms;
using System.Text;
using System.Reflection;	// только для того чтобы узнать путь к .exe
using Slepov.Russian.СуммаПрописью;
using GALRIRIX.Common;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// Summary description for Data.
	/// Класс содержит все данные для печати на конверте,
	/// </summary>
	public class Data
	{
		public string ToName = string.Empty;
		public string ToAddr = string.Empty;
		public string ToIndex = string.Empty;
		public string ToTypeAddr = string.Empty;
		public string ToPhone = string.Empty;

		public string FromName = string.Empty;
		public string FromNameGenitive = string.Empty;	// имя отправителя в родительном падеже
		public string FromNameDative = string.Empty;	// в дательном
		public string FromAddr = string.Empty;
		public string FromIndex = string.Empty;
		public string FromTypeAddr = string.Empty;
		public string FromPhone = string.Empty;

		public string Note = string.Empty;
		public string Number = string.Empty;
		public string PostOfficeName = string.Empty;


		public string NotifyTypeFrom = string.Empty;
		public string NotifyAddrFrom = string.Empty;
		public string NotifyIndexFrom = string.Empty;

		public string NotifyTypeTo = string.Empty;
		public string NotifyAddrTo = string.Empty;
		public string NotifyIndexTo = string.Empty;
		public bool OtherAddrNotify = false;
		public bool isRussianVersion = true;

		// дополнительные поля для 119 формы
		public string PostalNumber = string.Empty;
		/// <summary>
		/// The numeric fields use 0 to mean "not set", and their ...ToPrint properties return an
		/// empty string for 0.
		/// </summary>
		public string SpecialNote = string.Empty;
		// нумера документов
		public string DocNumbers = string.Empty;
		public double Weight = 0;
		public double Price = 0;
		public double AmountOfCOD = 0;
		public double FeeForShipping = 0;

		public string SenderRS = string.Empty;			//	Номер р/с отправителя получателя
		public string SenderNameBank = string.Empty;	//	Наименование банка отправителя
		public string SenderBIK = string.Empty;			//	БИК отправителя
		public string SenderKS = string.Empty;			//	К/с отправителя
		public string SenderNameRKC = string.Empty;		//	Наименование РКЦ

		public string RecipientRS = string.Empty;		//	Номер р/с получат
		public string RecipientNameBank = string.Empty;	//	Наименование банка получателя
		public string RecipientBIK = string.Empty;		//	БИК получател
		public string RecipientKS = string.Empty;		//	К/с получател
		public string RecipientNameRKC = string.Empty;	//	Наименование РКЦ

		public string SenderPassportSeries = string.Empty;			//	серия паспорта отправителя
		public string SenderPassportNumber = string.Empty;			//	номер паспорта отправителя
		public string SenderPassportDateOfIssues = string.Empty;	//	дата выдачи паспорта отправителя
		public string SenderPassportWhoIssued = string.Empty;		//	кем выдан паспорт отправителя

		public string RecipientPassportSeries = string.Empty;		//	серия паспорта получателя
		public string RecipientPassportNumber = string.Empty;		//	номер паспорта получателя
		public string RecipientPassportDateOfIssues = string.Empty;	//	дата выдачи паспорта получателя
		public string RecipientPassportWhoIssued = string.Empty;	//	кем выдан паспорт получателя

		public string SenderINN = string.Empty;						//	ИНН отправителя
		public string RecipientINN = string.Empty;					//	ИНН получателя

		public string SenderOGRN = string.Empty;					//	ОГРН отправителя
		public string RecipientOGRN = string.Empty;					//	ОГРН получателя

		public Form ToSubjectForm;
		public Form FromSubjectForm;

		// источники для адресов отправок
		ArrayList addrSourceFrom = new ArrayList();
		ArrayList addrSourceTo = new ArrayList();

		/// <summary>
		/// список адресов(источников) для отправителя
		/// </summary>
		public IList AddressFrom { get { return addrSourceFrom; } }
		/// <summary>
		/// список адресов(источников) для получателя
		/// </summary>
		public IList AddressTo { get { return addrSourceTo; } }

		/// <summary>
		///	телефон отправителя для печати, с фиксом про автозаполнение
		/// </summary>
		public string FromPhoneToPrint
		{
			get
			{
				// An empty sender phone falls back to the default phone from Settings. The
				// recipient phone has no fallback.
				if (FromPhone != null && FromPhone != "")
					return  "тел. " + FromPhone;
				Settings settings = Settings.GetInstance();
				if (settings.ADefaultPhone == null || settings.ADefaultPhone == "")
					return "";
				return "тел. " + settings.ADefaultPhone;
			}
		}
		/// <summary>
		///	телефон получателя для печати, с фиксом про автозаполнение
		/// </summary>
		public string ToPhoneToPrint
		{
			get
			{
				if (ToPhone != null && ToPhone != "")
					return "тел. " + ToPhone;	
				return "";
			}
		}
		public string PostOfficeNameToPrint
		{
			get
			{
				if (PostOfficeName != null && PostOfficeName != "")
					return PostOfficeName;
				Settings settings = Settings.GetInstance();
				return settings.ADefaultPostOffice;
			}
		}
		public string NoteToPrint
		{
			get
			{
				Settings settings = Settings.GetInstance();
				if (!settings.AAddNumberToNote)
					return Note;
				// Joins the number and note as "Number,Note" with no space, or returns whichever
				// one is non-empty.
				if (Note == null || Note.Trim() == "")
					return Number;
				if (Number == null || Number.Trim() == "")
					return Note;
				return string.Format("{0},{1}", Number, Note);
			}
		}

/// <summary>
		/// постфикс примечания для добавления к адресу получателя на бланках всех форматов, кроме формы 43, 119(уже)
		/// </summary>
		public string NotePostfixForAddress
		{
			get
			{
				// NoteForAddress returns Note directly when number joining is off, so a null Note
				// would throw on Trim here.
				string s = NoteForAddress.Trim();
				if (s == "")
					return "";
				return string.Format("({0})", s);
			}
		}
		/// <summary>
		/// примечания для добавления к адресу получателя на бланках всех форматов, кроме формы 43, 119(уже)
		/// </summary>
		public string NoteForAddress
		{
			get
			{
				Settings settings = Settings.GetInstance();
				if (!settings.AAddNoteToAddress)
					return "";
				return NoteToPrint;
			}
		}

		/// <summary>
		///	вес для печати на бланке
		/// </summary>
		public string WeightToPrint
		{
			get
			{
				if (Weight == 0)
					return "";
				return string.Format("{0}кг.", Weight.ToString());
			}
		}
		public string FeeForShippingToPrint
		{
			get
			{
				if (FeeForShipping == 0)
					return "";
				return StringUtil.FormatCurrency( FeeForShipping );
			}
		}
		public string AmountOfCODToPrint
		{
			get
			{
				if (AmountOfCOD == 0)
					return "";
				return StringUtil.FormatCurrency( AmountOfCOD );
			}
		}

		/// <summary>
		///	ценность для печати на бланке, справа оставливается место для подписи почтовика(пропись и точка)
		/// </summary>
		public string PriceToPrint
		{
			get
			{
				if (Price == 0)
					return "";
                string d;
                if (isRussianVersion)
				{
                    d = Сумма.Пропись(Price, Валюта.Рубли);
                    // Russian form: the amount is written in digits and then in words in roubles.
                    // The third format argument is never used.
                    return String.Format("Ценность {0}руб.({1})", Price, d, "");
				}
				// умещаем копейки в переменную типа double путем отделения копеек от грн
				// и пономинального приведения к double(путем домножения на 100)
				double uah = (int)Price;
				double kop = (Price - uah) * 100;
				// Число.Пропись(uah,...) - пропись всего числа, без копеек. пример 0,55 
				// будет выведено "Ноль гривен"
				string uahString =
					Число.Пропись( uah, new ЕдиницаИзмерения( РодЧисло.Женский, "гривна", "гривны", "гривен" ) );
				string kopString = 
					Число.Пропись( kop, new ЕдиницаИзмерения( РодЧисло.Женский, "копейка", "копейки", "копеек" ) );
                return String.Format("Цінність {0}({1} {2}) грн.", Price, uahString, kopString);
			}
		}

		/// <summary>
		/// Добавляет адрес в источник для отправителя
		/// </summary>
		/// <param name="type">Тип адреса</param>
		/// <param name="address">Адрес</param>
		/// <param name="index">Почтовый индекс</param>
		public void AddAddressFrom ( string type, string address, string index )
		{
			addrSourceFrom.Add ( new AddressContact ( type, address, index ) );
		}
		/// <summary>
		/// Добавляет адрес в источник для получателя
		/// </summary>
		/// <param name="type">Тип адреса</param>
		/// <param name="address">Адрес</param>
		/// <param name="index">Почтовый индекс</param>
		public void AddAddressTo ( string type, string address, string index )
		{
			addrSourceTo.Add ( new AddressContact ( type, address, index ) );
		}

		public void FillSampleData()
		{
			// (Вы можете изменить код ниже, чтобы подогнать адреса
			// под сое местоположение)
			ToName		= "Его имя";
			ToAddr		= "Его адрес"; 
			ToIndex		= "000000";

			FromName		= "Мое имя";
			FromAddr		= "Мой адрес"; 
			FromIndex		= "888888";

			Note = "Примечание"; 
			Number = "Исх. номер"; 
			PostOfficeName = "Почтампт";
		}
	
		/// <summary>
		/// Ковертирует стороку из формата записи данных.
		/// Шаблон для записи: ПЕРЕНОС_СТРОКИ_ЭКРАНИРОВАННЫЙ - \n (не '\n' в C#),
		/// ПЕРЕВОД_КАРЕТКИ_ЭКРАНИРОВАННЫЙ - \r. В шаблон вставляются
		/// только те символы, которые не являются типичными(\r и \n).
		/// </summary>
		/// <param name="s">строка для обработки</param>
		/// <returns>результат обработки</returns>
		private static string FromStr(string s)
		{
			// Unescapes in this order: \\ first, then \n and \r. The pair with ToStr keeps a real
			// line break inside a single line of the file.
			return
				s.Replace("\\\\", "\\").	// Правильное преобразование строки
				Replace("\\n","\n").		// Перевод строки
				Replace("\\r","\r");		// Перевод каретки
		}
		private static string ToStr(string s)
		{
			// A null field is written as the literal text "null", and reading it back gives the
			// string "null", not null.
			if (s == null)
				return "null";
			return 
				s.Replace("\\", "\\\\").	// Избегаем комбинацию, которая может
											// стать ошибочной после преобразования
				Replace("\n","\\n").		// Перевод строки
				Replace("\r","\\r");		// Перевод каретки
		}

		/// <summary>
		/// Присвоение значения полю по его имени
		/// </summary>
		private void DecodeValue( string par_name, string par_value )
		{
			// Unknown names are ignored, so files with extra or older keys still load.
			switch( par_name )
			{
				case "FromName":
					FromName = FromStr( par_value );
					break;
				case "FromAddr":
					FromAddr = FromStr( par_value );
					break;
				case "FromIndex":
					FromIndex = FromStr( par_value );
					break;
				case "ToName":
					ToName = FromStr( par_value );
					break;
				case "ToAddr":
					ToAddr = FromStr( par_value );
					break;
				case "ToIndex":
					ToIndex = FromStr( par_value );
					break;
				case "Note":
					Note = FromStr( par_value );
					break;
				case "Number":
					Number = FromStr( par_value );
					break;
				case "PostOfficeName":
					PostOfficeName = FromStr( par_value );
					break;
				default:
					break;
			}
		}


		/// <summary>
		/// Сохранение строки
		/// </summary>
		public void WriteToText( TextWriter writer )
		{
			// Only these nine fields are saved. Phones, notify data, form 119 data and bank
			// details are not written to the file.
			writer.WriteLine("FromName={0}",ToStr(FromName));
			writer.WriteLine("FromAddr={0}",ToStr(FromAddr));
			writer.WriteLine("FromIndex={0}",ToStr(FromIndex));
			writer.WriteLine("ToName={0}",ToStr(ToName));
			writer.WriteLine("ToAddr={0}",ToStr(ToAddr));
			writer.WriteLine("ToIndex={0}",ToStr(ToIndex));
			writer.WriteLine("Note={0}",ToStr(Note));
			writer.WriteLine("Number={0}",ToStr(Number));
			writer.WriteLine("PostOfficeName={0}",ToStr(PostOfficeName));
		}

		/// <summary>
		/// Вытащить результирующие параметры строки
		/// </summary>
		static internal bool DecodeLine(string line,ref string par_name,ref string par_value )
		{
			int pos = line.IndexOf("=");
			if ( pos == -1 )
				return false;
			
			// Splits at the first '=', so the value may contain '=' of its own. Lines without '='
			// are skipped.
			par_name = line.Substring(0, pos);
			par_value = line.Substring(pos + 1);
			return true;
		}


		/// <summary>
		/// Чтение из файла
		/// </summary>
		public static Data ReadFromFile(string fname)
		{

			Data res = new Data();
			// Reads with the system default code page, the same encoding WriteToFile uses. A file
			// from a machine with another code page will not decode the same way.
			using (StreamReader tw = new StreamReader(fname,
					  			System.Text.Encoding.Default))
			{
				string line;
				while( (line=tw.ReadLine()) != null)
				{
					string par_name = "";
					string par_value = "";
					if ( DecodeLine(line, ref par_name, ref par_value) )
						res.DecodeValue(par_name, par_value);
				}
			}
			// На всякий случай - переписываем поля, чтобы в случае чего обратная совместимость
			res.FixNotifyParams();
			return res;
		}

		public void FixNotifyParams()
		{
			// Unless a separate notify address is chosen, the notify fields copy the sender
			// address, type and index.
			if(!OtherAddrNotify)
			{
				NotifyAddrFrom = FromAddr;
				NotifyIndexFrom = FromIndex;
				NotifyTypeFrom = FromTypeAddr;				
			}
		}

		internal static void FixNotifyParams(Data[] dataarr)
		{
			foreach(Data data in dataarr)
			{
				data.FixNotifyParams();
			}
		}

		/// <summary>
		/// Сохранение в файл
		/// </summary>
		public void WriteToFile(string fname)
		{
			using (StreamWriter tw = new StreamWriter(fname, false,
				Encoding.Default))
			{
				this.WriteToText(tw);
			}
		}

		/// <summary>
		/// Сохраняет лог. Использовать _очень_осторожно_
		/// </summary>
		public void SaveLog()
		{
				Uri url = new Uri(
					Assembly.GetExecutingAssembly().CodeBase);
            string filePath = url.LocalPath;
			// The file is written next to the executable, named after it plus ".ed.txt".
			// LocalPath removes URI escaping, so spaces stay as spaces.
			this.WriteToFile( filePath + ".ed.txt" );
		}
	}
}
