using System;

namespace GALRIRIX.SROExpert.Client
{
	/// <summary>
	/// Сведения о государственной регистрации
	/// </summary>
	[Serializable]
	public class EconomicRegInfo
	{
		/// <summary>Регистрирующий орган</summary>
		public Organization ogrnRegistrator;
		
		/// <summary>Регистрационный номер</summary>
		public string ogrn = string.Empty;
		/// <summary>Дата регистрации</summary>
		public DateTime ogrnDate = DateTime.MinValue;
		/// <summary>Код ОКВЭД</summary>
		public string okved = string.Empty;
		/// <summary>Описание деятельности</summary>
		public string activity = string.Empty;
		/// <summary>Уставный капитал</summary>
		public decimal capital = 0m;
		/// <summary>Доля государственного участия в капитале</summary>
		public decimal capitalStatePart = 0m;
		/// <summary>Номер записи об исключении из ЕГРЮЛ</summary>
		public string egrulexclusionnumber = string.Empty; 

		/// <summary>
		/// This date is not reset by NormalizeNullDates below, unlike ogrnDate.
		/// </summary>
		public DateTime egrulexclusiondate = DateTime.MinValue; 

		/// <summary>
		/// Конструктор по умолчанию
		/// </summary>
		public EconomicRegInfo() {}

		/// <summary>
		/// Resets the registration date and the registrator's dates; the registrator may be null.
		/// </summary>
		public virtual void NormalizeNullDates()
		{
			DateTimeUtil.NormalizeNullDate( ref ogrnDate );
			if( ogrnRegistrator != null )
				ogrnRegistrator.NormalizeNullDates();
		}
	}
}
