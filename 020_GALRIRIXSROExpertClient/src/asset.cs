using System;
using System.Xml;
using System.Xml.Serialization;
using System.Collections;

namespace GALRIRIX.SROExpert.Client
{
	/// <summary>
	/// Объект учета - базовый класс
	/// </summary>
	[Serializable]
	[XmlInclude( typeof( DebtorDebt ) )]
	[XmlInclude( typeof( FixedAssets ) )]
	public class AssetBase
	{
		/// <summary>
		/// The group reference is serialized inside each asset, so an asset placed in a group's
		/// assets list writes the group again and the group writes its assets, and that cycle
		/// cannot be serialized.
		/// </summary>
		[XmlElement( "Group", typeof( AssetGroup ) )]
		public AssetGroup group;
		/// <summary>Уникальный в рамках группы номер объекта</summary>
		public string number;
		/// <summary>Полное наименование</summary>
		public string name;
		/// <summary>Краткие заметки об объекте</summary>
		public string notes;
		/// <summary>Номинальная стоимость</summary>
		public decimal costNominal;
		/// <summary>Рыночная (ориентировочная) стоимость</summary>
		public decimal costEstimated;
		/// <summary>Количество</summary>
		public decimal quantity = 1;
		/// <summary>Единица измерения</summary>
		public string unit = string.Empty;
		/// <summary>Ссылка на бизнес-объект</summary>
		public ObjLink  link;
		/// <summary>Ссылка на заключенный договор</summary>
		public Contract sale;
		/// <summary>Фотографии или изображения объекта</summary>
		[XmlElement( "Photos", typeof( FileDocument ) )] 
		public ArrayList photos { get { return _photos = _photos == null ? new ArrayList() : _photos; } set { _photos = value; } }
		
		/// <summary>
		/// Продано ли имущество?
		/// </summary>
		public bool isSold { get { return sale != null; } }
		/// <summary>
		/// Backing field for photos; the getter creates the list on first read, so photos is never
		/// null when read, even after null is assigned.
		/// </summary>
		ArrayList _photos;

		/// <summary>
		/// Конструктор по умолчанию
		/// </summary>
		public AssetBase() {}
		/// <summary>
		/// Простейший конструктор
		/// </summary>
		public AssetBase( string Name, decimal CostNominal, decimal CostEstimated )
		{
			// Quantity keeps its default of 1 and unit stays empty, so a single item needs no
			// extra setup.
			name          = Name; 
			costNominal   = CostNominal;
			costEstimated = CostEstimated;
		}
	}

	/// <summary>
	/// Дебиторская задолженность должника
	/// </summary>
	public class DebtorDebt : AssetBase
	{
		/// <summary>Дебитор должника</summary>
		public EconomicMember debitor;
		/// <summary>Дата возникновения</summary>
		public DateTime occurrence;

		/// <summary>
		/// Конструктор по умолчанию
		/// </summary>
		public DebtorDebt() {}
		/// <summary>
		/// Простейший конструктор
		/// </summary>
		public DebtorDebt( string Name, decimal CostNominal, decimal CostEstimated, EconomicMember Debitor,
			DateTime Occurrence ) : base( Name, CostNominal, CostEstimated )
		{
			// The occurrence date is stored as given; DebtorDebt has no NormalizeNullDates of its
			// own.
			debitor    = Debitor;
			occurrence = Occurrence;
		}

	}

	/// <summary>
	/// Основные средства
	/// </summary>
	public class FixedAssets : AssetBase
	{	
		/// <summary>Инвентарный номер</summary>
		public string inventoryNo;
		/// <summary>Год выпуска</summary>
		public int year;

		/// <summary>
		/// Конструктор по умолчанию
		/// </summary>
		public FixedAssets() {}
		/// <summary>
		/// Простейший конструктор
		/// </summary>
		public FixedAssets( string Name, decimal CostNominal, decimal CostEstimated, string InventoryNo, int Year )
			: base( Name, CostNominal, CostEstimated )
		{
			// Year is stored as given with no range check; 0 is what the default constructor
			// leaves.
			inventoryNo = InventoryNo;
			year        = Year;
		}
	}
}
