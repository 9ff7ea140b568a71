using GALRIRIX.Common.DataMap;
namespace GALRIRIX.PrintEnvelope
{
    /// <summary>
    /// Тип бланка
    /// </summary>
    public class TypeBlank
{
	/// <summary>
	/// Holds the code of a blank type; it is turned into a number or a description through the
	/// attributes on ETypeBlank.
	/// </summary>
	private string m_Code;

		//Конструктор по умолчанию
		public TypeBlank()
	{
	}

	//Конструктор по коду
	public TypeBlank(string Code)
	{
		this.Code = Code;
	}
		//Код типа бланка
	public string Code
	{
		get {return this.m_Code;}
		set { this.m_Code = value;}
	}


	//Числовое значение типа
	/// <summary>
	/// Получает Value numbers(значения чисел) относительно класса ETypeBlank 
	/// </summary>
	/// <returns></returns>
	public  int Value
	{get{return CodeAndDescriptionAttribute.GetValueByCode(typeof(ETypeBlank), this.Code);}}


	/// <summary>
	/// возвращает описание типа бланка
	/// </summary>
	/// <returns></returns>
	public  override string ToString()
	{			return CodeAndDescriptionAttribute.GetDescriptionByCode(Code, typeof(ETypeBlank));	}

	}
}
