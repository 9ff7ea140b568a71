using System;

namespace GALRIRIX.SROExpert.Client
{
	/// <summary>
	/// Классификатор бухгалтерского баланса
	/// </summary>
	public class BalanceR1
	{
		/// <summary>
		/// Версия классификатора бухгалтерского баланса
		/// </summary>
		public const string version = "1.0";
		/// <summary>
		/// Хэш кодов показателей
		/// </summary>
		static public System.Collections.Hashtable dict;

		static public EconomicIndexInfo b120;
		static public EconomicIndexInfo e120a;
		static public EconomicIndexInfo e120b;
		static public EconomicIndexInfo e120c;
		static public EconomicIndexInfo e240a;
		static public EconomicIndexInfo b300;
		static public EconomicIndexInfo b490;
		static public EconomicIndexInfo e620aa;
		static public EconomicIndexInfo e620ab;
		static public EconomicIndexInfo e620ba;
		static public EconomicIndexInfo e620bb;
		static public EconomicIndexInfo e620ca;
		static public EconomicIndexInfo e620cb;
		/// <summary>
		/// Rows are debt groups (budget, off-budget funds, monetary obligations); column 0 is
		/// principal and column 1 is penalties. EconomicState.AddDebtIndexes relies on this [3,2]
		/// shape.
		/// </summary>
		static public EconomicIndexInfo[,] DebtIndexes;
		/// <summary>
		/// The order of BaseIndexes matches the row order of the data passed to
		/// EconomicState.AddBaseIndexes.
		/// </summary>
		static public EconomicIndexInfo[] BaseIndexes;

		/// <summary>
		/// Private constructor: BalanceR1 holds only static data.
		/// </summary>
		BalanceR1() {}

		/// <summary>
		/// Добавить информацию о показателе
		/// </summary>
		static EconomicIndexInfo AddInfo( string code, string name, string desc )
		{
			EconomicIndexInfo info = new EconomicIndexInfo( code, name, desc, version );
			// Codes must be unique, because Hashtable.Add throws on a duplicate key.
			dict.Add( info.code, info );
			return info;
		}

		/// <summary>
		/// The static constructor runs before first use, so dict and all index fields are filled
		/// before any index lookup.
		/// </summary>
		static BalanceR1()
		{
			dict = new System.Collections.Hashtable();
			
			b120  = AddInfo( "120" , "Основные средства", "" );
			e120a = AddInfo( "120a", "Недвижимое имущество", "" );
			e120b = AddInfo( "120b", "Транспортные средства", "" );
			e120c = AddInfo( "120с", "Оборудование", "" );

			e240a = AddInfo( "240a", "Дебиторская задолженность (сумма строк 230+240 Ф1)", "" );
			b300  = AddInfo( "300" , "Общая сумма активов (сумма строк 190+290 Ф1)", "" );
			b490  = AddInfo( "490" , "Капитал и резервы", "" );

			e620aa = AddInfo( "620aa", "Бюджет, основной долг", "" );
			e620ab = AddInfo( "620ab", "Бюджет, штрафы и пени", "" );
			e620ba = AddInfo( "620ba", "Внебюджетные фонды, основной долг", "" );
			e620bb = AddInfo( "620bb", "Внебюджетные фонды, штрафы и пени", "" );
			e620ca = AddInfo( "620ca", "Денежные обязательства, основной долг", "" );
			e620cb = AddInfo( "620cb", "Денежные обязательства, штрафы и пени", "" );

			var debZ = new EconomicIndexInfo[3,2];
			debZ[0,0] = e620aa;
			debZ[0,1] = e620ab;
			debZ[1,0] = e620ba;
			debZ[1,1] = e620bb;
			debZ[2,0] = e620ca;
			debZ[2,1] = e620cb;
			DebtIndexes = debZ;

			BaseIndexes = new EconomicIndexInfo[7]	
			{	b300, b120, e120a, e120b, e120c, b490, e240a	};
		}
	}

	///
	/// Информация о экономическом параметре
	///
	[Serializable]
	public class EconomicIndexInfo
	{
		/// <summary>Код показателя</summary>
		public string code = string.Empty;
		/// <summary>Наименование показателя</summary>
		public string name = string.Empty;
		/// <summary>Краткое описание показателя</summary>
		public string desc = string.Empty;
		/// <summary>Версия классификатора</summary>
		public string ver = string.Empty;
		/// <summary>Предок в иерархии классификатора</summary>
		public EconomicIndexInfo parent;

		/// <summary>
		/// Конструктор по умолчанию
		/// </summary>
		public EconomicIndexInfo() {}

		///
		/// Конструктор создания показателя
		///
		public EconomicIndexInfo( string code, string name, string desc, string version )
		{
			this.code = code;
			this.name = name;
			this.desc = desc;
			ver = version;
		}
	}

	/// <summary>
	/// Экономический индикатор - значение
	/// </summary>
	[Serializable]
	public class EconomicIndex
	{
		/// <summary>Дата определения индикатора</summary>
		public DateTime date = DateTime.MinValue;
		/// <summary>Значение индикатора</summary>
		public decimal  value;
		/// <summary>Классификационная информация об индикаторе из классификатора</summary>
		public EconomicIndexInfo info;

		/// <summary>
		/// Конструктор по умолчанию
		/// </summary>
		public EconomicIndex () {}
		/// <summary>
		/// Конструктор создания нового индикатора по атрибутам
		/// </summary>
		public EconomicIndex (EconomicIndexInfo info) 
		{
			this.info  = info;
		}
		/// <summary>
		/// Конструктор создания нового индикатора
		/// </summary>
		public EconomicIndex (DateTime date, decimal value, EconomicIndexInfo info) 
		{
			this.date = date;
			this.value = value;
			this.info = info;
		}
	}
}
