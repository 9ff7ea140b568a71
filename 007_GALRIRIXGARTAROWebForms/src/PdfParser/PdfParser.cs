using System;
using System.Linq;
using System.IO;
using System.Windows.Forms;

using System.Text.RegularExpressions;

using GALRIRIX.GARTARO.Data.BO;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.WebForms.Model;

namespace GALRIRIX.GARTARO.WebForms.PdfParser {
	/// <summary>
	/// Функционал для разбора pdf файла
	/// с определением определения про
	/// цедуры
	/// </summary>
	public static class PdfParser {

		/// <summary>
		/// Максимальный размер разбираемого файла (в байтах)
		/// </summary>
		public const Int32 MaxFileSizeInBytes = 512000;

		/// <summary>
		/// Парсинг pdf файла
		/// </summary>
		/// <param name="fileName">
		/// Путь к файлу
		/// </param>
		/// <param name="procedureInfo">
		/// Процедура для заполнения
		/// </param>
		/// <returns>
		/// Признак успешного разбора
		/// </returns>
		public static Boolean ParsePdf(String fileName , ProcedureInfo procedureInfo) {
			String fileContent = String.Empty;
			FileInfo fileInfo = new FileInfo(fileName);
			if (!fileInfo.Exists)
				return false;
			// Files over MaxFileSizeInBytes (512000 bytes) are rejected before PDFBox loads them,
			// with a message to the user.
			if (fileInfo.Length > MaxFileSizeInBytes) {
				MessageBox.Show("Выбранный файл имеет размер больше 500 Кб и не будет обработан");
				return false;
			}
			// The document is closed in finally, so it is released even when getText throws; the
			// exception itself still leaves this method.
			org.apache.pdfbox.pdmodel.PDDocument pdfContent = null;
			try {
				pdfContent = org.apache.pdfbox.pdmodel.PDDocument.load(fileName);
				org.apache.pdfbox.util.PDFTextStripper textStripper = new org.apache.pdfbox.util.PDFTextStripper();
				fileContent = textStripper.getText(pdfContent);
			}
			finally {
				if (pdfContent != null)
					pdfContent.close();
			}
			// ============================ вот тут собственно парсинг
			String extractedText = fileContent.ToString();			// текст из файла 
			// PrepareText turns line breaks into spaces, so every later pattern can match across
			// the page and line breaks the PDF text carries.
			extractedText = PrepareText(extractedText);				// подготовка документа
			// так , часть документа которая повествует о решении и всех нюансах разрешения дела
			String resultPartText = GetResultPartText(extractedText);
			procedureInfo.Judge = ParseJudge(extractedText);									// арбитражный суд ( ПРИ этом метод возвращает уже форматированный и приятный текст )
			// The court id is looked up by the exact formatted name from ParseJudge, so any change
			// to that formatting changes which contact is found.
			procedureInfo.JudgeId = GetJudgeId(procedureInfo.Judge);							// в свойство интерфейса которое подходит под конт.ид
			procedureInfo.OrderDate = ParseOrderDate(extractedText);							// дата с которой все закрутилось
			procedureInfo.OrderNumber = ParseOrderNumber(extractedText);						// номер по которому определяем индекс процедуры (реально важное поле)
			procedureInfo.JudgeName = ParseJudgeName(extractedText);							// имя судьи или фио
			procedureInfo.ProcedureType = ParseProcedureType(resultPartText);					// с определением типа процедуры проблем никаких не было
			procedureInfo.Debtor = ParseDebtorInfo(resultPartText);								// тут наверное самое главное о должнике
			procedureInfo.NextSessionDate = ParseMeetingDate(resultPartText);					// след. заседание
			procedureInfo.Cost = ParseCost(resultPartText);										// вознаграждение , вернее определение как минимум
			// Only an observation procedure with a found next session date takes that date as its
			// finish date; every other case goes to ParseFinishDate.
			if (procedureInfo.ProcedureType == new Guid("00000005-0000-0000-0000-000000000000") && procedureInfo.NextSessionDate != String.Empty) {
				procedureInfo.FinishDate = procedureInfo.NextSessionDate;
			}
			else {
				// ParseFinishDate always returns an empty string, so outside that case FinishDate
				// is always empty.
				procedureInfo.FinishDate = ParseFinishDate(resultPartText);						// дата окончания
			}
			return true;
		}

		private static String ParseFinishDate(String resultPartText) {
			return String.Empty;
		}

		/// <summary>
		/// Получить блок текста в котором находится текст до конца страницы
		/// относящийся к результирующему предложению о принятии решения   
		/// </summary>
		/// <param name="sourceText">
		/// Исходный текст
		/// </param>
		/// <returns>
		/// Результирующий интересующий текст
		/// </returns>
		private static String GetResultPartText(String sourceText) {
			// Without RegexOptions.Singleline the dot stops at a line break, but PrepareText has
			// removed them, so the lazy group runs to the end of the text; if neither word is
			// found the result is empty.
			return GetByRegex(sourceText , @"(?<=((р\s?е\s?ш\s?и\s?л\s?)|(о\s?п\s?р\s?е\s?д\s?е\s?л\s?и\s?л\s?)))(.*?)$");
		}

		/// <summary>
		/// Парсинг номера дела
		/// </summary>
		/// <param name="sourceText">
		/// Исходный текст
		/// </param>
		/// <returns>
		/// Номер дела без пробелов
		/// </returns>
		public static String ParseOrderNumber(String sourceText) {
			return RemoveAllSpaces(GetByRegex(sourceText , @"[а-яА-Я]+[0-9]+\s?(\-|\–)\s?[0-9]+\s?\/\s?[0-9]+"));
		}

		/// <summary>
		/// Парсинг данных о должнике
		/// </summary>
		/// <param name="text">
		/// текст в нем и все дела
		/// </param>
		/// <returns>
		/// данные о должнике
		/// </returns>
		public static Debtor ParseDebtorInfo(String text) {

			// Patterns are tried in this order and the first non-empty match is kept; if none
			// matches, every field below is parsed from an empty string and stays empty.
			string[] parseDebtorRegexes = new string[] {
			 @"признать(.*?)заявление(.*?)\sобоснов(.*?)набл",
			 @"((ввести\sв\sотношении)(.*?)(проц)(.*?)(набл))",
			 @"((признать\sнесостоятельным)(.*?)(открыть\sконкурсное\sпроизводство))",
			 @"((признать)(.*?)(открыть\sконкурсное\sпроизводство))",
			 @"((ввести(.*?)\)))"};
			string parsedDebtorInfo = string.Empty;
			foreach (var regexString in parseDebtorRegexes) {
				parsedDebtorInfo = GetByRegex(text, regexString);
				if (parsedDebtorInfo != string.Empty) {
					break;
				}
			}


			Debtor resultDebtor = new Debtor();
			resultDebtor.Inn = ParseDebtorInn(parsedDebtorInfo);
			resultDebtor.Ogrn = ParseOgrn(parsedDebtorInfo);
			// The name is parsed twice: once expanded to full legal-form words, once shortened to
			// abbreviations.
			resultDebtor.FullName = ParseFullWordsInDebtorName(ParseDebtorName(parsedDebtorInfo));
			resultDebtor.ShortName = PrepareShortDebtorName(ParseDebtorName(parsedDebtorInfo));
			resultDebtor.Address = new Address {
				PostIndex = ParseDebtorPostIndex(parsedDebtorInfo)
				, Subject = ParseDebtorAddressSubject(parsedDebtorInfo)
				, Area = ParseDebtorAddressArea(parsedDebtorInfo)
				, City = ParseDebtorAddressCity(parsedDebtorInfo)
				, Street = ParseDebtorAddressStreet(parsedDebtorInfo)
				, House = ParseDebtorAddressHouse(parsedDebtorInfo)
				, Building = ParseDebtorAddressBuilding(parsedDebtorInfo)
				, Office = ParseDebtorAddressOffice(parsedDebtorInfo)
			};

			return resultDebtor;
		}

		public static String PrepareShortDebtorName(String debtorName) {
			String[] types = {
				@"открыт[а-яА-Я]+\sакцион[а-яА-Я]+\sобщест[а-яА-Я]+"
				, @"общест[а-яА-Я]+\sс\sограни[а-яА-Я]+\sответс[а-яА-Я]+"
				, @"управл[а-яА-Я]+\sкомпа[а-яА-Я]+"
				, @"закры[а-яА-Я]+\sакцион[а-яА-Я]+\sобщест[а-яА-Я]+"
				, @"индивид[а-яА-Я]+\sпредпр[а-яА-Я]+"
			};

			String[] newTypes = {
				"ОАО"
				, "ООО"
				, "УК"
				, "ЗАО"
				, "ИП"
			};

			// The replacements run in array order; each pattern is matched case-insensitively
			// against the text left by the previous one.
			for (int i = 0; i < types.Count() ; i++) {
				debtorName = Regex.Replace(debtorName , types[i] , newTypes[i] , RegexOptions.IgnoreCase);
			}
			return debtorName;
		}

		private static String ParseFullWordsInDebtorName(String debtorName) {
			String[] types = {
				@"открыт[а-яА-Я]+\sакцион[а-яА-Я]+\sобщест[а-яА-Я]+"
				, @"общест[а-яА-Я]+\sс\sограни[а-яА-Я]+\sответс[а-яА-Я]+"
				, @"управл[а-яА-Я]+\sкомпа[а-яА-Я]+"
				, @"закры[а-яА-Я]+\sакцион[а-яА-Я]+\sобщест[а-яА-Я]+"
				, @"\bООО\b"
				, @"\bУК\b"
				, @"\bЗАО\b"
				, @"\bОАО\b"
				, @"индивид[а-яА-Я]+\sпредпр[а-яА-Я]+"
				,"ИП\\s"
			};

			String[] newTypes = {
				"Открытое акционерное общество"
				, "Общество с ограниченной ответственностью"
				, "Управляющая компания"
				, "Закрытое акционерное общество"
				, "Общество с ограниченной ответственностью"
				, "Управляющая компания"
				, "Закрытое акционерное общество"
				, "Открытое акционерное общество"
				, "Индивидуальный предприниматель"
				,"Индивидуальный предприниматель "
			};

			// The full phrases are replaced before the bare abbreviations, which in turn run on
			// the text already expanded. "ИП" needs a following space here so that the pattern
			// does not match inside an ordinary word.
			for (int i = 0 ; i < types.Count() ; i++) {
				debtorName = Regex.Replace(debtorName , types[i] , newTypes[i] , RegexOptions.IgnoreCase);
			}
			return debtorName;
		}

		/// <summary>
		/// Парсинг субъекта РФ из про
		/// цедуры о должнике 
		/// </summary>
		/// <param name="debtorInfo">
		/// информация о должнике
		/// </param>
		/// <returns>
		/// субъект ( область +край +республика ) 
		/// </returns>
		public static String ParseDebtorAddressSubject(String debtorInfo) {
			// The short subject codes count only when a comma follows them, so the same letters
			// inside other words are not taken.
			return GetByRegex(debtorInfo , @"((РБ|РТ|ЧР|РМЭ|УР|ХМАО|РС|ЧАО|ЕАО|РД|КБР|МО|РА|АР)(?=(\,))|([а-яА-Я\-]+\s(республик.|респ\.))|((республик.|респ\.)\s[а-яА-Я\-]+)|([а-яА-Я\-]+\s(край|кр\.))|([а-яА-Я\-]+\s(область|обл\.)))\s?");
		}

		/// <summary>
		/// Парсинг из процедуры о должнике района в котором находится должник
		/// </summary>
		/// <param name="debtorInfo">
		/// информация о должнике
		/// </param>
		/// <returns>
		/// район
		/// </returns>
		private static String ParseDebtorAddressArea(String debtorInfo) {
			return GetByRegex(debtorInfo , @"[а-яА-Я]+\s(район|р\.|рн\.|р-н\.)");
		}

		/// <summary>
		/// Парсинг из процедуры о должнике города
		/// в котором находится должник
		/// </summary>
		/// <param name="debtorInfo">
		/// информация о должнике
		/// </param>
		/// <returns>
		/// город 
		/// </returns>
		private static String ParseDebtorAddressCity(String debtorInfo) {
			// The lookbehind requires an ОАО/ООО-style name before the settlement, and the
			// lookahead requires a comma and a street word after it; a bare address with no
			// company name gives an empty city.
			return GetByRegex(debtorInfo , @"(?<=(((открытого\s{0,}акционерного\s{0,}общества\s{0,}|ОАО)|((обществ(а|о)(\s){0,}[а-яА-Я]\s[а-яА-Я]{0,}(\s)[а-яА-Я]{0,})|ООО))(((\s){0,}(«|"")(.*?)|)\s(«|\""){0,}(.*?)(»|"")))(.*?))(город|г\.|г\s|село|с\.|с\s|деревня|дер\.|д\.|д\s|поселок|пос\.|п\s|станица|ст\.)\s?[а-яА-Я\-\–\s]+(?=(\,\s(улица|ул\s|ул\.|проспект|пр-т\.?|бульвар|бул\.?|набережная|наб\.|наб\s|перекресток|пер-т\.?|переулок|пер\.|пер\s|площадь|пл.)))");
		}

		public static String ParseDebtorAddressCitySimple(String addressString) {
			String result = GetByRegex(addressString , @"(город|г\.|г\s|село|с\.|с\s|деревня|дер\.|д\.|д\s|поселок|пос\.|п\s|станица|ст\.|пгт\.|(поселок\sгородского\sтипа))\s?[а-яА-Я\-\–\s]+(?=(\,\s(улица|ул\s|ул\.|проспект|пр-т\.?|бульвар|бул\.?|набережная|наб\.|наб\s|перекресток|пер-т\.?|переулок|пер\.|пер\s|площадь|пл.)))");
			// When no settlement is found the whole input is returned, not an empty string.
			return result != String.Empty ? result : addressString;
		}

		/// <summary>
		/// Парсинг из процедуры о должнике Улицы 
		/// в которои находится должник
		/// </summary>
		/// <param name="debtorInfo">
		/// информация о должнике
		/// </param>
		/// <returns>
		/// улица
		/// </returns>
		private static String ParseDebtorAddressStreet(String debtorInfo) {
			return GetByRegex(debtorInfo , @"(((улица|ул\s|ул\.|проспект|пр-т\.?|просп|бульвар|бул\.?|набережная|наб\.|наб\s|перекресток|пер-т\.?|переулок|пер\.|пер\s|площадь|пл\.|пл\s)\s?[0-9а-яА-Я\-\–\s]+))");
		}

		/// <summary>
		/// Парсинг из процедуры о должнике номера 
		/// дома в котором находится должник 
		/// </summary>
		/// <param name="debtorInfo">
		/// информация о должнике
		/// </param>
		/// <returns>номер дома</returns>
		private static String ParseDebtorAddressHouse(String debtorInfo) {
			// The lookbehind needs a street word before the number, so only digits straight after
			// a street name, with an optional "дом"/"д.", count as the house; "ул. Ленина, д. 5"
			// gives "5".
			return GetByRegex(debtorInfo , @"(?<=(((улица|ул\.?|проспект|пр-т\.?|бульвар|бул\.?|набережная|наб\.?|перекресток|пер-т\.?|переулок|пер\.?|площадь|пл.)\s?[0-9а-яА-Я\-\–\s]+)(\s|\,\s)((дом\s)|(д\.\s)|(д\.))?))([0-9]+)");
		}

		/// <summary>
		/// Парсинг из процедуры о должнике номера блока ( корпуса , строения , сектора )
		/// в котором находится должник 
		/// </summary>
		/// <param name="debtorInfo">
		/// информация о должнике
		/// </param>
		/// <returns>блок , корпус , строение или секция</returns>
		private static String ParseDebtorAddressBuilding(String debtorInfo) {
			return GetByRegex(debtorInfo , @"(блок|б\.|бл\.|строение|стр\.?|корпус|корп\.|секция|сек\.)\s[0-9]+([а-я])?");
		}

		/// <summary>
		/// Парсинг из процедуры о должнике номера плсещения
		/// в котором находится должник
		/// </summary>
		/// <param name="debtorInfo">
		/// информация о должнике
		/// </param>
		/// <returns>помещение , офис , квартира или комната</returns>
		private static String ParseDebtorAddressOffice(String debtorInfo) {
			// More specific room words come first; the last pattern, tried only when none of them
			// match, needs street, house and block before the office number.
			String[] officeRegexString = new String[] {
				@"((помещение|пом)(\.|\.\s|\s))[0-9а-яА-Я]+",
				@"((офис|оф)(\.|\.\s|\s))[0-9а-яА-Я]+",
				@"((квартира|кв)(\.|\.\s|\s))[0-9а-яА-Я]+",
				@"((комната|ком)(\.|\.\s|\s))[0-9а-яА-Я]+",
				@"(?<=(((улица|ул\s|ул\.|проспект|пр-т\.?|бульвар|бул\.?|набережная|наб\.|наб\s|перекресток|пер-т\.?|переулок|пер\.|пер\s|площадь|пл\.|пл\s)\s?[0-9а-яА-Я\-\–\s]+))(\s|\.|\,|\,\s+)((дом|д\.?)\s?)?[0-9]+([\s?а-я\s?])?(\s|\,|\.|-)?\s?(блок|б\.|бл\.|строение|стр\.|корпус|корп\.|секция|сек\.)\s[0-9]+([а-я])?(\s|\,|\.|-)?\s?)(((офис|квартира|кв\.?|оф\.?|помещение|пом\.|ком\.|комната)\s?[0-9]+))"
			};
			foreach(var regexString in officeRegexString) {
				String result = GetByRegex(debtorInfo , regexString);
				if(result != String.Empty) {
					return result;
				}
			}
			return String.Empty;
		}

		/// <summary>
		/// Парсинг адреса ( уже в струтуре )
		/// </summary>
		/// <param name="addressString">
		/// адрес
		/// </param>
		/// <returns>
		///адрес в структуре адрес
		/// </returns>
		public static Address ParseAddress(String addressString) {
			addressString = PrepareText(addressString);						// подготовка текста , удаление лишних символов и тд
			return new Address {
				PostIndex = ParseDebtorPostIndex(addressString)
				, Subject = ParseDebtorAddressSubject(addressString)
				, Area = ParseDebtorAddressArea(addressString)
				, City = ParseDebtorAddressCity(addressString)
				, Street = ParseDebtorAddressStreet(addressString)
				, House = ParseDebtorAddressHouse(addressString)
				, Building = ParseDebtorAddressBuilding(addressString)
				, Office = ParseDebtorAddressOffice(addressString)
			};
		}

		/// <summary>
		/// Парсинг полного адреса без определения названия компании
		/// </summary>
		/// <param name="addressString">
		/// адрес ( маленькая строка )
		/// </param>
		/// <returns>
		/// соотв. объект Address
		/// </returns>
		public static Address ParseAddressFromString(String addressString) {
			addressString = PrepareText(addressString);
			// Only the index, subject, area and city are filled; the street, house, building and
			// office keep the defaults of Address.
			return new Address {
				PostIndex = ParseDebtorPostIndexSimple(addressString)
				, Subject = ParseDebtorAddressSubject(addressString)
				, Area = ParseDebtorAddressArea(addressString)
				, City = ParseDebtorAddressCity(addressString)
			};
		}

		/// <summary>
		/// Удаление всех пробелов
		/// </summary>
		/// <param name="spacedString">
		/// строка для обработки
		/// </param>
		/// <returns>
		/// строка без пробелов
		/// </returns>
		private static String RemoveAllSpaces(String spacedString) {
			return spacedString.Replace(" " , String.Empty);
		}

		/// <summary>
		/// Парсинг инн должника
		/// </summary>
		/// <param name="sourceText">
		/// Обрабатываемый текст (  чистое рассуждение )
		/// </param>
		/// <returns>
		/// инн таки
		/// </returns>
		private static String ParseDebtorInn(String sourceText) {
			// Twelve digits are tried before ten, so a twelve-digit number is not cut to its first
			// ten.
			String regex = @"(?<=(ИНН\s?(\s|\:\s)?))([0-9]{12}|[0-9]{10})";
			String parsedValue = GetByRegex(sourceText , regex);
			return RemoveAllSpaces(parsedValue);
		}

		/// <summary>
		/// Парсинг огрна 
		/// </summary>
		/// <param name="sourceText">
		/// намек на текст
		/// </param>
		/// <returns>
		/// ОГРН
		/// </returns>
		public static String ParseOgrn(String sourceText) {
			// Any run of 15 or 13 digits counts, with no label required, so another long number
			// earlier in the text can be taken instead.
			String regex = @"([0-9]{15})|([0-9]{13})";
			return GetByRegex(sourceText , regex);
		}

		/// <summary>
		/// Парсинг наименования должника
		/// </summary>
		/// <param name="sourceText">
		/// текст для обработки
		/// </param>
		/// <returns>
		/// наименование должника
		/// </returns>
		public static String ParseDebtorName(String sourceText) {
			// наименование должника  можеть быть например :
			/* 
				открытого акционерного общества "Наименование"
				Общества с ограниченной ответственностью "Наименование"
				ИП Фамилия Имя Отчество
			 */
			String[] regexes = new String[] { 
				@"((открытого\s{0,}акционерного\s{0,}общества\s{0,}|ОАО)|((обществ(а|о)(\s){0,}[а-яА-Я]\s[а-яА-Я]{0,}(\s)[а-яА-Я]{0,})|ООО))\s((""(.*?)"")|(«(.*?)»)|(""(.*?)""(.*?)"")|(«(.*?)»(.*?)»))",
				@"(ИП|(индивидуального\sпредпринимателя\s))(([а-яА-Я\-]+\s+[а-яА-Я\-\–]+\s+[а-яА-Я\-\–]+\s+)|([а-яА-Я\-\–]+\s+[а-яА-Я]{1}(\.)\s+[а-яА-Я]{1}(\.)))"
			};
			String parsedOrgName = String.Empty;
			foreach (var regexString in regexes) {
				parsedOrgName = GetByRegex(sourceText , regexString);
				if (parsedOrgName != String.Empty) {
					break;
				}
			}
			return parsedOrgName;
		}

		/// <summary>
		/// Парсинг почтового индекса должника
		/// </summary>
		/// <param name="sourceText">
		/// Текст для обработки
		/// </param>
		/// <returns>
		/// Почтовый индекс должника
		/// </returns>
		public static String ParseDebtorPostIndex(String sourceText) {
			// Labelled forms come first; the first pattern with any match wins, and the later ones
			// are looser fallbacks.
			String[] regexes = new String[] {
				@"(?<=(адрес:)\s?)([0-9]{6})"
			 ,@"(?<=(по\sадресу:)\s?)([0-9]{6})"
			 ,@"(?<=\s)[0-9]{6}?=(\s|\,)"
			 ,@":[0-9]{6}(\s|\,)"
			 ,@"(?<=\()[0-9]{6}"
			 ,@"(?<=\s)[0-9]{6}(?=\,)"
			};
			String parsedIndex = String.Empty;
			foreach (var regexString in regexes) {
				parsedIndex = GetByRegex(sourceText , regexString);
				if (parsedIndex != String.Empty) {
					break;
				}
			}
			return parsedIndex;
		}

		public static String ParseDebtorPostIndexSimple(String addressString) {
			String result = GetByRegex(addressString , @"[0-9]{6}");
			// Like ParseDebtorAddressCitySimple, this returns the whole input when no six-digit
			// run is found.
			return result != String.Empty ? result : addressString;
		}

		/// <summary>
		/// Парсинг имени судьи
		/// </summary>
		/// <param name="sourceText">
		/// исходный текст
		/// </param>
		/// <returns>
		/// имя судьи либо фио или два слова с фамильей фамилия и инициалами
		/// </returns>
		public static String ParseJudgeName(String sourceText) {
			// Two name orders are allowed: initials before the surname, or the surname before the
			// initials, the latter only at the very end of the text.
			return GetByRegex(sourceText , @"(?<=Судья\s+)(([а-яА-Я]{1}\.\s?[а-яА-Я]{1}\.\s?[а-яА-Я\-]+)|([а-яА-Я\-\–]+\s+[а-яА-Я]{1}\.\s?[а-яА-Я]{1}\.\s?)$)");
		}

		/// <summary>
		/// Парсинг типа процедуры
		/// </summary>
		/// <param name="sourceText">
		/// исходная строка
		/// </param>
		/// <returns>
		/// Guid типа процедуры
		/// </returns>
		public static Guid ParseProcedureType(String sourceText) {
			String[] procedure = new String[] { 
				@"(ввести(.*?)проц(.*?)набл)" 
				, @"(ввести\sв\sотношении)(.*?)(проц)(.*?)(набл)"
				, @"(?<=(((р\s?е\s?ш\s?и\s?л\s?)|(о\s?п\s?р\s?е\s?д\s?е\s?л\s?и\s?л\s?)))(.*?))(ввести(.*?)проц(.*?)набл)"
				, @"(?<=(((р\s?е\s?ш\s?и\s?л\s?)|(о\s?п\s?р\s?е\s?д\s?е\s?л\s?и\s?л\s?)))(.*?))((ввести\sв\sотношении)(.*?)(проц)(.*?)(набл))"
			};
			// Groups are checked in a fixed order: observation, bankruptcy proceedings, sale of
			// property, debt restructuring. The first group with a match decides, so text that
			// fits two groups takes the earlier one.
			foreach (var regexStr in procedure) {
				if (!String.IsNullOrEmpty(GetByRegex(sourceText , regexStr)))
					return new Guid("00000005-0000-0000-0000-000000000000");		// наблюдение
			}

			procedure = new String[] { 
				@"(признать\sнесостоятельным)(.*?)(открыть\sконкурсное\sпроизводство)"
				, @"(признать)(.*?)(открыть\sконкурсное\sпроизводство)"
				, @"(?<=(((р\s?е\s?ш\s?и\s?л\s?)|(о\s?п\s?р\s?е\s?д\s?е\s?л\s?и\s?л\s?)))(.*?))((признать\sнесостоятельным)(.*?)(открыть\sконкурсное\sпроизводство))"
				, @"(?<=(((р\s?е\s?ш\s?и\s?л\s?)|(о\s?п\s?р\s?е\s?д\s?е\s?л\s?и\s?л\s?)))(.*?))((признать)(.*?)(открыть\sконкурсное\sпроизводство))" 
			};
			foreach (var regexStr in procedure) {
				if (!String.IsNullOrEmpty(GetByRegex(sourceText , regexStr)))
					return new Guid("00000006-0000-0000-0000-000000000000");       // конкурсное производство
			}

			procedure = new String[] { @"(ввести(.*?)проц(.*?)реализ(.*?)имущ)" , @"(ввести\sв\sотношении(.*?)(проц)(.*?)(реализ)(.*?)имущ)"};
			foreach (var regexStr in procedure) {
				if (!String.IsNullOrEmpty(GetByRegex(sourceText , regexStr)))
					return new Guid("0000000A-0000-0000-0000-000000000000");			   // реализация имущества
			}

			procedure = new String[] { @"(ввести(.*?)проц(.*?)реструктуриз(.*?)долгов)" , @"(ввести\sв\sотношении(.*?)(проц)(.*?)(реструктуриз)(.*?)долгов)" , @"(начать(.*?)проц(.*?)реструктуриз(.*?)долгов)"  };
			foreach (var regexStr in procedure) {
				if (!String.IsNullOrEmpty(GetByRegex(sourceText , regexStr)))
					return new Guid("00000009-0000-0000-0000-000000000000");    // реструктуризация долгов
			}

			// If nothing matches, observation is returned as well, so the caller cannot tell a
			// found observation from a failed parse.
			return new Guid("00000005-0000-0000-0000-000000000000");									// по умолчанию - наблюдение
		}

		/// <summary>
		/// Парсинг размера вознаграждения
		/// </summary>
		/// <param name="sourceText">
		/// слово статист() 45000 рублей 
		/// </param>
		/// <returns>
		/// 45000
		/// </returns>
		public static String ParseCost(String sourceText) {
			// Only five-digit amounts count, either plain or split by a space or dash, such as "45
			// 000" or "45-000"; removing the spaces turns "45 000" into "45000".
			String correctString1 = RemoveAllSpaces(GetByRegex(sourceText , @"(?<=((утвердить|назначить)(.*?)(((в\s)?размере)|(в\sсумме)|(суммы)))(.*?))(([0-9]{2}(\s|\-|\–)[0-9]{3})|([0-9]{5}))(?=((.*?)(рублей|руб|руб\.)))"));
			String correctString = GetByRegex(correctString1 , @"[0-9]{4,}");
			// When no amount is found "30000" is returned, so an empty fee never reaches the
			// record.
			return correctString == String.Empty ? "30000" : correctString;			// значение по умолчанию
		}

		/// <summary>
		/// Парсинг даты и времени след. судебного заседания
		/// </summary>
		/// <remarks>
		/// 
		/// судебное заседание по рассмотрению отчетов арбитражного управляющего и вопроса о продлении срока внешнего управления в отношении
		/// ООО «Наименование» назначить на «7» декабря 2010 года на 13:00 во 2-м арбитражном суде ... области по адресу:
		/// </remarks>
		/// <param name="sourceText">
		/// желтоватая строка
		/// </param>
		/// <returns>
		/// дата в формат стринг
		/// </returns>
		public static String ParseMeetingDate(String sourceText) {
			String[] meetingRegexArray = new String[] {
				@"(?<=(по\sсуществу(.*?))на\s)(.*?)(?=(в\sпомещении))"
			 ,@"(?<=(судебное\sзаседание\sпо(.*?)на\s))(.*?)(?=(в\sпомещении))"
			 ,@"(?<=(назначить)(.*?)(на\s))(.*?)(?=(\sв\sпомещении))"
			 ,@"(?<=(по\sсуществу(.*?))на\s)(.*?)((мин\.))"
			};
			foreach (var meetingRegex in meetingRegexArray) {
				String meetingString = GetByRegex(sourceText , meetingRegex);										// выцепляем строку /// с необходимой датой
				if (meetingString != String.Empty) {
					String resultString = String.Empty;
					meetingString = RemoveNonCharactersInDate(meetingString);
					// The date part may be quoted, as in «7» декабря 2010; the time part is added
					// after a space, for example "7 декабря 2010 13:00".
					resultString += GetByRegex(meetingString , @"(\""|«)?[0-9]{1,2}(\""|»)?\s[а-яА-Я]+\s[0-9]{4}");
					resultString += " ";
					resultString += GetByRegex(meetingString , @"[0-9]{1,2}((\sчасов\s)|(\sчас\.\s)|(\sч\.\s)|(\:)|(\-))([0-9]+)?");
					DateTime time;
					// A pattern whose text does not parse as a date is skipped and the next
					// pattern is tried; DateTime.TryParse uses the current culture, so Russian
					// month names need a Russian culture.
					if (DateTime.TryParse(resultString , out time)) {               // проверка корректности даты
						return time.ToShortDateString();
					}
				}
			}
			return String.Empty;
		}

		/// <summary>
		/// Подготовка текста , также уберает месяца и делает модификации и к формированию нормальной даты
		/// </summary>
		/// <param name="sourceString">
		/// исходная строчка
		/// </param>
		/// <returns>
		/// подготовленная строка ( не является заменой RemoveAllSpaces  )
		/// </returns>
		private static String RemoveNonCharactersInDate(String sourceString) {
			String[] hours = new String[] { @"\sчасов\s" , @"\sчас\s" , @"\sчас\.\s" , @"\sминут\s{0,}" , @"\sмин\.\s{0,}" };
			// The hour and minute words become colons, and then "00" is added, so "13 часов"
			// becomes "13:00" and "13 часов 30 минут" becomes "13:30:00".
			sourceString = hours.Aggregate(sourceString , (current , pattern) => Regex.Replace(current , pattern , ":"));				// часы заменяем на двоеточие
			sourceString += "00";																					// так для удобства
			String[] years = new String[] { @"года" , @"\bг\b\.{0,}"};
			// Both "года" and "г" become "г."; the "г" pattern needs no dot, but the letter г
			// counts only as a separate word.
			sourceString = years.Aggregate(sourceString , (current , yearPattern) => Regex.Replace(current , yearPattern , "г."));	// то же и с годами
			sourceString = RemoveSpecificChar(sourceString , '"');
			sourceString = RemoveSpecificChar(sourceString , '«');
			sourceString = RemoveSpecificChar(sourceString , '»');
			// удаление предлогов в и на
			String[] invalidWords = new String[] {"в\\s" , "на\\s"};
			// Prepositions are removed only when a space follows them, but the patterns are not
			// bounded at word starts, so word endings in "в" or "на" before a space go as well.
			sourceString = invalidWords.Aggregate(sourceString , (current , wordPattern) => Regex.Replace(current , wordPattern , String.Empty));
			return sourceString;
		}

		/// <summary>
		/// Получить значение из исходного текста с помощью регулярного выражения
		/// </summary>
		/// <param name="sourceText">
		/// Исходный текст
		/// </param>
		/// <param name="regexText">
		/// Регулярное выражение
		/// </param>
		/// <returns>
		/// Значение
		/// </returns>
		public static String GetByRegex(String sourceText , String regexText) {
			// A null or empty input gives an empty string, never null, so callers compare with
			// String.Empty.
			if (String.IsNullOrEmpty(regexText) || String.IsNullOrEmpty(sourceText)) {
				return String.Empty;
			}

			// Every pattern is matched case-insensitively and only the first match is returned.
			Regex regex = new Regex(regexText , RegexOptions.IgnoreCase);
			Match match = regex.Match(sourceText);
			return match.Success ? match.Value : String.Empty;
		}

		/// <summary>
		/// Подготовка текста
		/// Переносы строк заменяются пробелами
		/// Убирание переводов строк
		/// Замена нескольких пробелов одним
		/// </summary>
		/// <param name="sourceText">
		/// Исходный текст
		/// </param>
		/// <returns>
		/// Текст без переводов строк, форматированный
		/// </returns>
		public static String PrepareText(String sourceText) {
			String fileContent = sourceText.Replace("\n" , " ");
			fileContent = fileContent.Replace("\r" , " ");
			fileContent = Regex.Replace(fileContent , @" +" , " ");	// заменяем несколько пробелов одним
			fileContent = fileContent.Trim();	// а также удаляем пробелы с начала и конца строки
			return fileContent;
		}

		/// <summary>
		/// Удалить некоторый символ
		/// </summary>
		/// <param name="sourceText">
		/// Текст
		/// </param>
		/// <param name="specificChar">
		/// Символ для удаления
		/// </param>
		/// <returns>
		/// Текст без специфического символа
		/// </returns>
		public static String RemoveSpecificChar(String sourceText , Char specificChar) {
			sourceText = sourceText.Replace(specificChar , ' ');
			sourceText = Regex.Replace(sourceText , @" +" , " ");
			return sourceText;
		}

		/// <summary>
		/// Парсинг даты определения
		/// </summary>
		/// <param name="sourceText">
		/// Исходный текст
		/// </param>
		/// <returns>
		/// Дата объявления в виде строки
		/// </returns>
		public static String ParseOrderDate(String sourceText) {
			String regex = @"(«|\"")?\s?[0-9]{1,2}\s?(»|\"")?\s?[а-яА-Я]+\s{0,}[0-9]{4,}";
			String parsedValue = GetByRegex(sourceText , regex);
			parsedValue = RemoveSpecificChar(parsedValue , '"');
			parsedValue = RemoveSpecificChar(parsedValue , '«');
			parsedValue = RemoveSpecificChar(parsedValue , '»');
			parsedValue = PrepareText(parsedValue);
			// " г." is added so the date text has a year mark after it; if TryParse still fails,
			// the raw text with " г." is returned instead of an empty string.
			parsedValue += " г.";
			DateTime parsedDate = DateTime.Now;
			if (DateTime.TryParse(parsedValue , out parsedDate)) {
				return parsedDate.ToShortDateString();
			}
			return parsedValue;
		}

		/// <summary>
		/// Парсинг наименования арбитражного суда
		/// </summary>
		/// <param name="sourceText">
		/// Исходный текст
		/// </param>
		/// <returns>
		/// Наименование арбитражного суда
		/// </returns>
		public static String ParseJudge(String sourceText) {
			// The result is lower-cased first, and only words outside the skip list are
			// capitalised later; "Санкт-Петербурга" is taken with the three words that follow it.
			String result = GetByRegex(sourceText , @"(арбит(.*?)\sсуд)\s((республики\sмарий\sэл)|([а-яА-Я\-]+\sкрая)|([а-яА-Я\-]+\sреспублики)|(республики\s[а-яА-Я\-]+)|(([а-яА-Я\-]+)\s(области|края|автономного\sокруга|АО|автономной\sобласти|округа))|(города\s((москв(а|ы))|(санкт\-петербурга\s([а-яА-Я]+\s){3}))))").ToLower();
			result = Regex.Replace(result , @"(арбит(.*?)\sсуд)" , @"Арбитражный суд " , RegexOptions.IgnoreCase);
			result = Regex.Replace(result , @"АС\s" , "Арбитражный суд ");
			// Splitting on the dash as well lets each part of a hyphenated name be capitalised.
			String[] parsedPhrase = result.Split(' ' , '-');
			String regexSkipPattern = @"\b(края|области|суд|автономного|автономной|города|округа|и)\b";
			foreach (var word in parsedPhrase) {
				if (Regex.IsMatch(word , regexSkipPattern))
					continue;
				Char[] chars = word.ToCharArray();
				if (chars.Length == 0)
					continue;
				chars[0] = Char.ToUpper(chars[0]);
				// The word is put into the pattern without escaping, so a word holding regex
				// symbols changes the pattern.
				result = Regex.Replace(result , @"\b" + word + @"\b" , new String(chars));
			}
			return PrepareText(result);
		}

		/// <summary>
		/// Получение Id суда по его наименованию
		/// </summary>
		/// <param name="judgeFullName">
		/// Полное наименование суда в текстовом варианте, необходимое для поиска
		/// </param>
		/// <returns>
		/// Id суда в БД, либо Guid.Empty, если суд не был найден в БД
		/// </returns>
		public static Guid GetJudgeId(String judgeFullName) {
			ContactDS contactDS = ContactBO.ExistsByName(judgeFullName);
			// Only the first contact with that name is used.
			if (contactDS.Contact.Count > 0)
				return contactDS.Contact[0].contact_id;
			return Guid.Empty;
		}

		/// <summary>
		/// Получение информации о представителе в виде массива из 3х элементов
		/// Имя, Отчество, Фамилия
		/// </summary>
		/// <param name="fullName">
		/// Полное ФИО представителя в виде строки, разделенное пробелами
		/// </param>
		/// <returns>
		/// Массив из Имени, Отчества, Фамилии представителя, индексация
		/// соответственно 0, 1, 2
		/// </returns>
		public static String[] ParsePhysicalName(String fullName) {
			// An empty string gives null, but a null argument does not; it fails later in Replace.
			if (fullName == String.Empty) {
				return null;
			}
			String[] ret = new String[3];
			// Dots become spaces, so initials such as "И.И." split into separate parts.
			fullName = fullName.Replace("." , " ");
			fullName = PrepareText(fullName);
			String[] fio = PrepareText(fullName).Split(' ');
			if (fio.Count() == 1) {
				ret[0] = fio[0];
				ret[1] = String.Empty;
			}
			if (fio.Count() >= 2) {
				ret[0] = fio[0];
				ret[1] = fio[1];
			}
			if (fio.Count() == 3) {
				ret[2] = String.Format("{0}" , fio[2]);
			}
			else if (fio.Count() >= 4) {
				// A fifth part or more is dropped; only parts three and four are joined into the
				// last element.
				ret[2] = String.Format("{0} {1}" , fio[2] , fio[3]);
			}
			if (fio.Count() <= 2) {
				ret[2] = String.Empty;
			}
			return ret;
		}

		/// <summary>
		/// Проверка предпринимателя на индивидуальность
		/// нету смысла мучать регексы при таком бабском порядке слов
		/// </summary>
		/// <param name="fullName">
		/// Имя заявителя
		/// </param>
		/// <returns>
		/// Является ли представитель индивидуальным предпринимателем
		/// </returns>
		public static Boolean CheckForIndividualAntreprener(String fullName) {
			fullName = PrepareText(fullName);
			String[] regexes = new String[2] {
				@"(^|\s)ИП\s" , 
				@"индивид[а-яА-Я]+\sпредпр[а-яА-Я]+"
			};
			foreach (var regex in regexes) {
				if (GetByRegex(fullName , regex) != String.Empty)
					return true;
			}
			return false;
		}

		/// <summary>
		/// Получение Имени Отчества фамилии индивидуального предпринимателя
		/// ( нету смысла использовать груповые регексы так как На входе порядок слов
		/// не определен. хотя можно было попробовать , но игры с индексами задолбали бы )
		/// </summary>
		/// <param name="fullName">
		/// Строка из которой извлекается имя ИП
		/// </param>
		/// <returns>
		/// Найденное имя ИП
		/// </returns>
		public static String GetIndividualAntreprenerName(String fullName) {
			// Everything after the marker made of letters, spaces, dashes and dots is returned,
			// which may include the words that follow the name.
			return GetByRegex(fullName , @"(?<=(((^|\s)ИП\s)|(индивидуальный\sпредприниматель\s)))([а-яА-Я\s\-\.]+)");
		}
	}
}
