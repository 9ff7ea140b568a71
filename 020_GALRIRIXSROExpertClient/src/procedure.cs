using System;
using System.Collections;
using System.Text;
using System.Xml;
using System.Xml.Serialization;

using ICSharpCode.SharpZipLib;
using ICSharpCode.SharpZipLib.Zip;

namespace GALRIRIX.SROExpert.Client
{
	/// <summary>
	/// Класс описывает метаданные процедуры
	/// </summary>
	[Serializable]
	[XmlRoot( "report_metainfo" )]
	public class ReportMetainfo
	{
		/// <summary>
		/// Типы процедур
		/// </summary>
		public enum ProcedureType
		{
			/// <summary>
			/// Наблюдение
			/// </summary>
			Nabludenie  = 00,
			/// <summary>
			/// Финансовое оздоровление
			/// </summary>
			Ozdorovlenie= 01,
			/// <summary>
			/// Внешнее управление
			/// </summary>
			Upravlenie  = 02,
			/// <summary>
			/// Конкурсное производство
			/// </summary>
			Konkurs     = 03,
			/// <summary>
			/// Мировое соглашение
			/// </summary>
			Mirovaya    = 04,
		}

		/// <summary>
		/// Кодовые обозначения процедур
		/// </summary>
		/// <param name="type">Тип закодированной процедуры</param>
		/// <returns>Расшифровка процедуры</returns>
		public static string GetProcedureName( ProcedureType type )
		{
			// A value outside the enum returns an empty string.
			string retV = string.Empty;
			switch( type )
			{
				case ProcedureType.Nabludenie:   retV = "Наблюдение";            break;
				case ProcedureType.Ozdorovlenie: retV = "Финансовое оздоровление"; break;
				case ProcedureType.Upravlenie:   retV = "Внешнее управление";    break;
				case ProcedureType.Konkurs:      retV = "Конкурсное производство";   break;
				case ProcedureType.Mirovaya:     retV = "Мировое соглашение";    break;
			}
			return retV;
		}

		/// <summary>
		/// Типы данных сообщений
		/// </summary>
		public enum TypeKind
		{
			/// <summary>
			/// Сообщение
			/// </summary>
			Communique  = 00,
			/// <summary>
			/// Отчет
			/// </summary>
			Report      = 01,
			/// <summary>
			/// Сведения о финансовом состоянии
			/// </summary>
			Funds       = 02,
			/// <summary>
			/// Выгрузка, предназначенная для отправки в Арбитраж
			/// </summary>
			Export      = 03,
			/// <summary>
			/// Аукцион заявка
			/// </summary>
			AuctionFrom	= 04,
			/// <summary>
			/// Аукцион ответ
			/// </summary>
			AuctionTo	= 05
		}

		/// <summary>
		/// Информация о версии данных
		/// </summary>
		public decimal version =.1m;
		/// <summary>
		/// Версия ядра АМ
		/// </summary>
		public string amaversion = string.Empty;	
		/// <summary>
		/// Версия базы данных АМ
		/// </summary>
		public string amadbversion = string.Empty;	
		/// <summary>
		/// Тип данных сообщения
		/// </summary>
		public TypeKind dataKind;
		/// <summary>
		/// Дата отчета
		/// </summary>
		public DateTime reportingDate = DateTime.Now;
		/// <summary>
		/// Тип процедуры (наблюдения, внешнее управления...)
		/// </summary>
		public ProcedureType type;
		/// <summary>
		/// Управляющий
		/// </summary>
		public Person manager;
		/// <summary>
		/// Должник
		/// </summary>
		public EconomicMember deptor;
		/// <summary>
		/// ID процедуры или Руководитель(для случая ЧП)
		/// </summary>
	    public int manprocId;

		/// <summary>
		/// Проверить даты, привести к пустой дате, если не задано ни одной даты
		/// </summary>
		public virtual void NormalizeNullDates()
		{
			// Normalizes metadata dates; the debtor and manager may be null.
			DateTimeUtil.NormalizeNullDate( ref reportingDate );
			if( manager != null ) manager.NormalizeNullDates();
			if( deptor  != null ) deptor.NormalizeNullDates();
		}

		/// <summary>
		/// Имя файла содержащего метаинф. в Zip архиве
		/// </summary>
		internal const string metaFileName = "meta-inf.xml";
		/// <summary>
		/// Конструктор по умолчанию
		/// </summary>
		public ReportMetainfo() {}

		public void SetType(TypeKind dkind) { dataKind = dkind; }
		/// <summary>
		/// Версия метаинформации
		/// </summary>
		public const decimal VERSION = 1.1m;

		/// <summary>
		/// Описание для метаинформации по процедуре
		/// </summary>
		/// <returns>Строковое описание</returns>
		public override string ToString()
		{
			StringBuilder sb = new StringBuilder();
			sb.Append("==== метаинформация по процедуре =====\n");
			sb.AppendFormat("Тип процедуры: {0}\n", GetProcedureName(type));
			// deptor and manager must be non-null here.
			sb.AppendFormat("Должник      : {0} ({1})\n", deptor.Fullname, deptor.inn);
			sb.AppendFormat("Управляющий  : {0} ({1})\n", manager.Fullname, manager.inn);
			return sb.ToString();
		}

		/// <summary>
		/// Загрузить метаинформацию для Zip-архива 
		/// </summary>
		/// <param name="fname">Имя файла архива</param>
		/// <returns>Объект метаинформации</returns>
		public static ReportMetainfo LoadZipped( string fname )
		{
			ReportMetainfo metainf = null;
			try 
			{
				Storage store = new Storage( fname );
				// A failure inside the archive is wrapped in ApplicationException, keeping the
				// original as the inner exception.
				metainf = (ReportMetainfo)store.LoadData(metaFileName, typeof(ReportMetainfo));
			}
			catch ( Exception e )
			{
				throw new ApplicationException("ReportMetainfo: load failed", e);
			}
			return metainf;
		}
	}

	/// <summary>
	/// Публикации в сми (газета и.т.д)
	/// </summary>
	public class Publication
	{
		/// <summary>
		/// Проверить дату публикации, привести к пустой дате, если она не задана
		/// </summary>
		public void NormalizeNullDates() { DateTimeUtil.NormalizeNullDate( ref date ); }

		/// <summary>Газета(и.т.д)</summary>
		public string newspaper = "Российская газета";
		/// <summary>Дата</summary>
		public DateTime date = DateTime.MinValue;
		/// <summary>Выпуск газеты</summary>
		public string issue = string.Empty;		
		/// <summary>Номер в газете</summary>
		public string noticeNo = string.Empty;	

		/// <summary>Конструктор по умолчанию</summary>
		public Publication() {}
		/// <summary>Простейший конструктор</summary>
		public Publication ( DateTime date, string issue, string noticeNo )
		{
			this.date = date;
			this.issue = issue;
			this.noticeNo = noticeNo;
		}
	}	    

	/// <summary>
	/// Класс описывает внутренний формат объекта "Сведения о процедуре"
	/// </summary>
	[Serializable]
	[XmlRoot( "manager_procedure" )]
	public class ManagerProcedure : ReportMetainfo
	{
		/// <summary>
		/// Выгружаемые данные
		/// </summary>
		internal const string dataFileName = "procdata.xml";
	    /// <summary>
		/// Информация об аукционе
		/// </summary>
		public Auction auction;
		/// <summary>
		/// Номер заключенной сделки
		/// </summary>
		public string dealNumber = string.Empty;
		/// <summary>
		/// Дата заключения договора о распоряжении имуществом
		/// </summary>
		public DateTime startDate = DateTime.MinValue;
		/// <summary>
		/// Дата окончания действия договора о распоряжении имуществом
		/// </summary>
		public DateTime finishDate = DateTime.MinValue;
		/// <summary>
		/// Дата определения размера вознаграждения арбитражн¬ого управляющего
		/// </summary>
		public DateTime designationDate = DateTime.MinValue;
		/// <summary>
		/// Размер вознаграждения арбитражного управляющего
		/// </summary>
		public decimal managerFee = 0m;
		/// <summary>
		/// Страховой полис арбитражного управляющего
		/// </summary>
		public Contract insurancePolicy;
		/// <summary>
		/// Основание для утверждения должника
		/// </summary>
		public string grounds = string.Empty;
		/// <summary>
		/// Признак заявления должника
		/// </summary>
		public bool deptorApplicant;
		/// <summary>
		/// При признаке заявления должника - информация о кредиторе
		/// , при признаке заявления кредитора - информация о должнике
		/// </summary>
		public EconomicMember applicant;
		/// <summary>
		/// Сведения об арбитражном суде
		/// </summary>
		public Organization court;
		/// <summary>
		/// Информация о публикации сообщения в печатных источниках
		/// </summary>
		public Publication publication;
        /// <summary>
        /// Информация о планируемых сделках по распоряжению имуществом
        /// </summary>
		[XmlElement( "planned_deal", typeof( AccreditedContract ) )]
		public ArrayList plannedDeals;
		/// <summary>
		/// Информация о проводимых сделках по распоряжению имуществом
		/// </summary>
		[XmlElement( "actual_deal", typeof( AccreditedContract ) )]
		public ArrayList actualDeals;
		/// <summary>
		/// Масса должника
		/// </summary>
		[XmlElement( "Massa", typeof( AssetBase ) )] 
		public ArrayList Massa;

		/// <summary>
		/// plannedDeals and actualDeals are iterated without null checks. Init creates only
		/// plannedDeals, and Load normalizes before Init, so missing lists throw here.
		/// </summary>
		public override void NormalizeNullDates()
		{
			// даты общей информации
			base.NormalizeNullDates();
			DateTimeUtil.NormalizeNullDate( ref startDate );
			DateTimeUtil.NormalizeNullDate( ref finishDate );
			DateTimeUtil.NormalizeNullDate( ref designationDate );
			// страховой полис
			if( insurancePolicy != null ) insurancePolicy.NormalizeNullDates();
			// заявитель
			if( applicant != null ) applicant.NormalizeNullDates();
			// суд
			if( court != null ) court.NormalizeNullDates();
			// публикация
			if( publication != null ) publication.NormalizeNullDates();
			// запланированные + актуальные контракты
			foreach( AccreditedContract contract in plannedDeals ) contract.NormalizeNullDates();
			foreach( AccreditedContract contract in actualDeals  ) contract.NormalizeNullDates();
		}

		/// <summary>
		/// Конструктор по умолчанию
		/// </summary>
		public ManagerProcedure() 
		{	
			// New procedures carry the current model version, which LoadZipped checks.
			version = VERSION;			
		}

		/// <summary>
		/// Регистрация факта сделки
		/// </summary>
		/// <param name="contract">Данные о сделке</param>
		public void PlanDeal(AccreditedContract contract)
		{
			if( plannedDeals == null ) plannedDeals = new ArrayList();
			plannedDeals.Add( contract );
		}

		/// <summary>
		/// Регистрация совершенной сделки
		/// </summary>
		/// <param name="contract">Данные о сделке</param>
		public void RegisterDeal(AccreditedContract contract)
		{
			if( actualDeals == null ) actualDeals = new ArrayList();
			actualDeals.Add( contract );
		}

		/// <summary>
		/// Получить метаинформацию
		/// </summary>
		/// <returns></returns>
		public ReportMetainfo GetMetaInfo()
		{
			// The copy carries only names and inn for the debtor, so the metadata file holds a
			// light debtor record. manager is shared, not copied.
			ReportMetainfo metainf = new ReportMetainfo();
			metainf.version = VERSION;
			metainf.amaversion = amaversion;
			metainf.amadbversion = amadbversion;
			metainf.dataKind = dataKind;
			metainf.reportingDate = reportingDate;
			metainf.type = type;
			metainf.manager = manager;
			metainf.manprocId = manprocId;
			// делаем копию предприятия
			if( deptor.IsOrganization() )
			{
				Organization dOrg = (Organization)deptor;
				metainf.deptor = new Organization(dOrg.longname, dOrg.briefname, dOrg.inn);
			}
			else
			{
				Person dPerson  = (Person)deptor;
				metainf.deptor = new Person(dPerson.firstname, dPerson.middlename, dPerson.lastname, dPerson.inn);
			}
			return metainf;
		}

		/// <summary>
		/// Переинициализация внутренней структуры данных
		/// </summary>
		public void Init()
		{
			// Fills every reference the editing code reads, and rebuilds the index lookup that
			// deserialization leaves empty.
			if( deptor == null ) deptor = new Organization();
			if( deptor.IsOrganization() )
			{
				Organization org = ( Organization )deptor;
				if( org.director == null   ) 
					org.director = new Emploee( string.Empty, new Person() );
			}
			if( deptor.stateInfo == null ) deptor.stateInfo = new EconomicState();
			deptor.stateInfo.Reinit();
			if( deptor.regInfo == null  ) deptor.regInfo = new EconomicRegInfo();
			if( deptor.regInfo.ogrnRegistrator == null ) deptor.regInfo.ogrnRegistrator = new Organization();
			if( deptor.regAddress == null ) deptor.regAddress = new Address();
			if( deptor.factAddress == null ) deptor.factAddress = new Address();
			if( plannedDeals == null ) plannedDeals = new ArrayList();
			if( manager == null     ) manager = new Person();
			if( applicant == null   ) applicant = new Organization();
			if( court == null       ) court = new Organization();
		}

		/// <summary>
		/// Сохранить сведения в файле
		/// </summary>
		/// <param name="fname">Полное имя файла</param>
		public void Save(string fname)
		{ 
			Storage.SaveToFile( fname, this, typeof(ManagerProcedure)); 
		}

		/// <summary>
		/// Прочитать сведения о процедуре из файла
		/// </summary>
		/// <param name="fname">Полное имя файла</param>
		public static ManagerProcedure Load(string fname)
		{
			ManagerProcedure proc = 
				(ManagerProcedure)Storage.LoadFromFile(fname, typeof(ManagerProcedure));
			// Dates are normalized before Init, so objects that Init creates are not normalized
			// here.
			proc.NormalizeNullDates();
			proc.Init();
			return proc;
		}

		/// <summary>
		/// Извлечь отчет Word из архива в файл
		/// </summary>
		/// <param name="fname">Полное имя файла архива</param>
		/// <param name="dst_file_name">Полное имя файла отчета</param>
		public static void GetWordReport( string fname, string dst_file_name )
		{ 
			Storage store = new Storage( fname );
			store.SaveEntityToFile( "report.doc", dst_file_name );			
		}
		
		/// <summary>
		/// Сохранить сведения о процедуре в Zip-архиве
		/// </summary>
		/// <param name="fname">Полное имя файла архива</param>
		public void SaveZipped(string fname)
		{
			try 
			{
				// Entry names are written with code page 866 so that Cyrillic file names survive
				// in the archive. This setting is global and also affects other zip operations in
				// the process.
				ZipStrings.CodePage = 866; // Russian Code Page

				Storage store = new Storage( fname );
				store.Add( metaFileName, GetMetaInfo() );
				store.Add( dataFileName, this );
				store.SaveData();
			}
			catch ( Exception e )
			{
				throw new ApplicationException("Error in saving procedure zipped info occured", e);
			}
		}

		/// <summary>
		/// Сохранить сведения о процедуре и прикрепленные файлы в Zip-архиве
		/// </summary>
		/// <param name="fname">Полное имя файла архива</param>
		/// <param name="attachFiles">Список файлов вложений</param>
		/// <param name="currentPath">Путь к файлам вложений</param>
		public void SaveZippedAttach( string fname, IList attachFiles, string currentPath )
		{
			try 
			{
				ZipStrings.CodePage = 866; // Russian Code Page

				Storage store = new Storage( fname );
				store.Add( metaFileName, GetMetaInfo() );
				store.Add( dataFileName, this );

				foreach( string filename in attachFiles )
				{
					// The archive entry name is the path with currentPath removed; every
					// occurrence is removed, not only a leading one.
					string aname = filename.Replace(currentPath,"");
					store.Add( aname, filename );
				}

				store.SaveData();
			}
			catch ( Exception e )
			{
				throw new ApplicationException("Error in saving procedure zipped info occured", e);
			}
		}

		/// <summary>
		/// Загрузить внутренний формат объекта сохранения из Zip-архива
		/// </summary>
		/// <param name="fname">Полное имя файла архива</param>
		public static new ManagerProcedure LoadZipped( string fname )
		{
			ManagerProcedure procMan = null;
			try 
			{
				Storage store = new Storage( fname );
				ReportMetainfo metainf = ReportMetainfo.LoadZipped( fname );

				// check mectainf version
				if( metainf.version != VERSION )
					throw new ApplicationException("Data model version mismatch");
				// Both the metadata and the data must carry VERSION, and their procedure types
				// must match; otherwise loading fails.
				procMan = (ManagerProcedure)store.LoadData(dataFileName, typeof(ManagerProcedure));

				// check data version
				if( procMan.version != VERSION )
					throw new ApplicationException("Data model version mismatch");
				if( metainf.version != procMan.version || metainf.type != procMan.type )
					throw new ApplicationException("Data model consistency mismatch");

				// информация о сведениях
				procMan.NormalizeNullDates();
				procMan.Init();
			}
			catch ( Exception e )
			{
				throw new ApplicationException("Error in loading procedure zipped info occured", e);
			}
			// Any failure, including a version mismatch, reaches the caller wrapped in a single
			// ApplicationException.
			return procMan;
		}
	}

	/// <summary>
	/// Заявление кредитора о наличии у
	/// должника имущества, на которое
	/// предъявлены притязания других кредиторов
	/// </summary>
	[Serializable]
	public class PropertyClaim
	{
		/// <summary>
		/// Реквизиты претендентов
		/// </summary>
		public string requisities = string.Empty; 
		/// <summary>
		/// Общая сумма притязаний других кредиторов
		/// </summary>
		public decimal totalAmount = 0.00m;
		/// <summary>
		/// Наименование круг других кредиторов,
		/// имеющих притязания на тоже имущество
		/// </summary>
		public string creditors = string.Empty;

		/// <summary>
		/// Реквизиты претендентов(Отч)
		/// </summary>
		public string DgRequisities { get { return requisities; } }
		/// <summary>
		/// Общая сумма притязаний других кредиторов(Отч)
		/// </summary>
		public decimal DgTotalAmount { get { return totalAmount; } }
		/// <summary>
		/// Наименование круг других кредиторов,(Отч)
		/// имеющих притязания на тоже имущество
		/// </summary>
		public string DgCreditors { get { return creditors; } }

		/// <summary>
		/// Конструктор по умолчанию
		/// </summary>
		public PropertyClaim() {}

		/// <summary>
		/// Полный конструктор
		/// </summary>
		public PropertyClaim( string requisities, decimal totalAmount, string creditors )
		{
			this.requisities = requisities;
			this.totalAmount = totalAmount;
			this.creditors = creditors;
		}
	}
}
