using System;
using System.Collections;
using System.Xml;
using System.Xml.Serialization;

namespace GALRIRIX.SROExpert.Client
{
	/// <summary>
	/// Информация о финансовом состоянии
	/// </summary>
	[Serializable]
	public class EconomicState
	{
		/// <summary>Средняя численность работников за последний отчетный период</summary>
		public int numEmploees;
		/// <summary>Средний уровень заработной платы за последний отчетный периодd</summary>
		public decimal  avgSalary;

		/// <summary>Длина списка показателей</summary>
		const int indexesLength = 2;
		/// <summary>Дата определения общей суммы кредиторской задолженности</summary>
		public DateTime debtsDate = DateTime.MinValue;
		/// <summary>Даты определения значений основных показателей</summary>
		public DateTime[] mainIndexesDates = new DateTime[indexesLength] 
			{	DateTime.MinValue,	DateTime.MinValue };
		/// <summary>Экономические индикаторы</summary>
		[XmlElement( "economic_indexes", typeof( EconomicIndex ) )] 
		public ArrayList indexes = new ArrayList();
		/// <summary>
		/// Null until ClaimProperty first adds a claim.
		/// </summary>
		[XmlElement( "property_claim", typeof( PropertyClaim ) )] 
		public ArrayList propertyClaims;
		/// <summary>
		/// Null until LogAssetChange runs; NormalizeNullDates skips it while it is null.
		/// </summary>
		[XmlElement( "asset_delta", typeof( AssetDelta ) )] 
		public ArrayList assetDeltas;

		/// <summary>
		/// Проверить даты, привести к пустой если не заполнены
		/// </summary>
		public void NormalizeNullDates()
		{
			// Each date is reset in place; the array elements are passed by ref so the stored
			// values change.
			DateTimeUtil.NormalizeNullDate( ref debtsDate );
			for( int i = 0; i < mainIndexesDates.Length; i++ )
				DateTimeUtil.NormalizeNullDate( ref mainIndexesDates[i] );
			// изменения в составе имущества
			if ( assetDeltas != null )
				foreach ( AssetDelta delta in assetDeltas )
					delta.NormalizeNullDates();
		}

		/// <summary>
		/// Словарь экономических параметров
		/// </summary>
		Hashtable dict = new Hashtable();

		/// <summary>
		/// Конструктор по умолчанию
		/// </summary>
		public EconomicState()
		{
			// The default dates depend on the current clock. Example: in 2024 the base index dates
			// are 01.01.2021 and 01.01.2024.
			debtsDate = DateTime.Now;
			mainIndexesDates[1] = new DateTime( DateTime.Now.Year, 1, 1 );
			mainIndexesDates[0] = mainIndexesDates[1].AddYears( -3 );
		}

		/// <summary>
		/// Очистить информацию о состоянии должника
		/// </summary>
		public void Clear()
		{
			indexes.Clear();
			dict.Clear();
		}

		/// <summary>
		/// Переинициализировать внутренние структуры данных
		/// </summary>
		public void Reinit()
		{
			// Rebuilds the lookup from the serialized list, because dict is not serialized and is
			// empty after loading. As in AddIndex, only the first index for each key is kept.
			dict.Clear();
			foreach( EconomicIndex index in indexes )
			{
				string key = makeKey( index.date, index.info.code );
				if( !dict.ContainsKey( key ) )
					dict.Add( key, index );
			}
		}

		/// <summary>
		/// Получить показатель
		/// </summary>
		/// <param name="date"> Дата расчета показателя</param>
		/// <param name="code"> Код показателя</param>
		public EconomicIndex GetIndex( DateTime date, string code )
		{
			// Returns null when no index matches the date and code.
			return (EconomicIndex)dict[makeKey( date, code )];
		}

		/// <summary>
		/// Получить показатель
		/// </summary>
		/// <param name="date"> Дата расчета показателя</param>
		/// <param name="info"> Описание показателя</param>
		public EconomicIndex GetIndex( DateTime date, EconomicIndexInfo info )
		{
			return (EconomicIndex)dict[makeKey( date, info.code )];
		}

		/// <summary>
		/// Добавить показатель
		/// </summary>
		public EconomicIndex AddIndex( DateTime date, decimal value, EconomicIndexInfo info )
		{
			EconomicIndex index = new EconomicIndex( date, value, info );
			AddIndex(index);
			return index;
		}

		/// <summary>
		/// Добавить показатель
		/// </summary>
		public void AddIndex( EconomicIndex index )
		{
			// Duplicates are kept in the list, but the lookup keeps only the first index added for
			// each key.
			indexes.Add( index );
			string key = makeKey( index.date, index.info.code );
			if( !dict.ContainsKey( key ) )
				dict.Add( key, index );
		}

		/// <summary>
		/// Создать уникальный строковой ключ на основе
		/// кода и даты показателя
		/// </summary>
		static string makeKey( DateTime date, string code )
		{
			// The key uses the culture's short date format, so keys built under a different
			// culture will not match. The time part is dropped, so values on the same day share a
			// key.
			return "D" + date.ToShortDateString() + "C" + code;
		}

		/// <summary>
		/// Добавить информацию об имуществе, на которое претендует кредитор
		/// </summary>
		public void ClaimProperty( PropertyClaim claim )
		{
			if( propertyClaims == null ) propertyClaims = new ArrayList();
			propertyClaims.Add( claim );
		}

		/// <summary>
		/// Добавить информацию об изменениях в составе имущества
		/// </summary>
		public void LogAssetChange( AssetDelta delta )
		{
			if( assetDeltas == null ) assetDeltas = new ArrayList();
			assetDeltas.Add( delta );
		}	

		/// <summary>
		/// data must be at least [3,2]. Row i is a debt group and column j holds principal (0) or
		/// penalties (1); all values get debtsDate.
		/// </summary>
		internal void AddDebtIndexes( decimal[,] data )
		{
			int size = BalanceR1.DebtIndexes.GetLength( 0 );
			for( int i = 0; i < size; i++ )
			{
				for( int j = 0; j < indexesLength; j++ )
					AddIndex( new EconomicIndex( debtsDate, data[i,j], BalanceR1.DebtIndexes[i,j] ) );
			}	
		}

		/// <summary>
		/// data must be at least [7,2]. Row i follows BaseIndexes, and column j uses
		/// mainIndexesDates[j].
		/// </summary>
		internal void AddBaseIndexes( decimal[,] data )
		{
			int size = BalanceR1.BaseIndexes.GetLength( 0 );
			for( int i = 0; i < size; i++ )
			{
				for( int j = 0; j < indexesLength; j++ )
					AddIndex( new EconomicIndex( mainIndexesDates[j] , data[i,j], BalanceR1.BaseIndexes[i] ) );
			}	
		}
	}
}
