using System;
using System.Collections;
using System.Xml;
using System.Xml.Serialization;

namespace GALRIRIX.SROExpert.Client
{
	/// <summary>
	/// Класс описывает объект аукциона.
	/// </summary>
	[Serializable]
	[XmlRoot("auction")]
	public class Auction
	{
		/// <summary>
		/// Id аукциона на сайте
		/// </summary>
		public int GARTAROId = 0;

		/// <summary>
		/// Id аукциона в АЮ
		/// </summary>
		public string AuctionId = string.Empty;

		/// <summary>
		/// Дата проведения аукциона
		/// </summary>
		public DateTime AuctionDate = DateTime.MinValue;
		
		/// <summary>
		/// Документы выкладываемые на аукцион
		/// </summary>
		[XmlElement( "Documents", typeof( Document ) )] 
		public ArrayList Documents;
	}
}
