using System.Xml.Serialization;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// Настройки размещения полей извещения старого конструктора (settings.xml в архиве
	/// ConstrSettings): сторона корреспондента и сторона отправителя
	/// </summary>
	public class ConstrCommon
	{
		public ConstrFields ConstrFieldsTo = new ConstrFields();
		public ConstrFields ConstrFieldsFrom = new ConstrFields();
	}

	/// <summary>
	/// Поля одной стороны: фоновое изображение, строки имени, адреса и индекса
	/// </summary>
	public class ConstrFields
	{
		public string imgName;
		public FieldsLine Name = new FieldsLine();
		public FieldsLine Address = new FieldsLine();
		public FieldsLine Index = new FieldsLine();
	}

	/// <summary>
	/// Осевые линии одного поля
	/// </summary>
	public class FieldsLine
	{
		[XmlElement("LineAlign")]
		public LineAlign[] LineAlign = new LineAlign[0];
	}

	/// <summary>
	/// Осевая линия: X, Y, длина (мм) и видимость
	/// </summary>
	public class LineAlign
	{
		public float numX;
		public float numY;
		public float numZ;
		public bool active;
	}
}
