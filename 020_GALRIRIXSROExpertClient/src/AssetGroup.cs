using System;
using System.Xml;
using System.Xml.Serialization;
using System.Collections;

namespace GALRIRIX.SROExpert.Client
{
	/// <summary>
	/// Группа имущества должника
	/// </summary>
	[Serializable]
	[XmlInclude( typeof( AssetGroup ) )]
	public class AssetGroup
	{		
		/// <summary>Наименование группы</summary>
		public string name;
		/// <summary>Номер счета бухгалтерского учета</summary>
		public string account;
		/// <summary>Имущество, входящее в данную группу</summary>
		[XmlElement( "assets", typeof( AssetBase ) )]
		public ArrayList assets;

		/// <summary>
		/// Конструктор по умолчанию
		/// </summary>
		public AssetGroup() {}
		/// <summary>
		/// Простейший конструктор
		/// </summary>
		public AssetGroup( string name, string account )
		{
			// The assets list stays null here; callers must create it before adding items.
			this.name    = name;
			this.account = account;
		}
	}
}
