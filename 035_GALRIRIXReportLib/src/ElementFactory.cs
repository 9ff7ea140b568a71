using System;
using System.Collections;

using System.Xml;

namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// фабрика элементо документа
	/// </summary>
	public sealed class ElementFactory : IElementFactory
	{
		/// <summary>
		/// фабрика элементов документа - singleton pattern
		/// </summary>
		public static readonly ElementFactory TheInstance = new ElementFactory();

		/// <summary>
		/// список типов элементов документа поддерживаемых фабрикой
		/// </summary>
		private Hashtable _elementfactory = null;
		
		/// <summary>
		/// конструктор фабрики элементов документа
		/// </summary>
		private ElementFactory()
		{
			_elementfactory = new Hashtable();
		}
		
		/// <summary>
		/// процедура регистрации (добавления) нового вида элемента документа в фабрику
		/// </summary>
		/// <param name="key">ключ, по которому этот вид элемента будет идентифицироваться в фабрике</param>
		/// <param name="elementType">тип элемента типа typeof(Element)</param>
		public void Register(string key, Type elementType)
		{
			// Keys are stored lowercased so registration and lookup are case-insensitive.
			_elementfactory[key.ToLower()] = elementType;
		}
		
		/// <summary>
		/// функция создания объекта определенного типа
		/// </summary>
		/// <returns> IElement</returns>
		/// <param name="key">тип создаваемого объекта</param>
		public IElement Produce(string key)
		{
			// An unknown key yields a null Type and Activator throws ArgumentNullException.
			return (IElement) Activator.CreateInstance((Type) _elementfactory[key.ToLower()]);
		}
	}

	#region Custom attributes support

	/// <summary>
	/// To associate an attribute/value pair with a class (element) add it like this:
	/// [Element("attribute_name", "attribute_value")]
	/// Then use the supplied Eval function to convert a string to the value into the appropriate type.
	/// (It can be overriden in derived classes.)
	/// </summary>
	
	[AttributeUsage(AttributeTargets.Field)]
	public class ElementAttribute : System.Attribute
	{
		#region Data members

		/// <summary>
		/// The name of the attribute.
		/// </summary>
		public string Name;

		/// <summary>
		/// The default value of the attribute. It is typed as an object and
		/// should be statically converted to the appropriate type in the Eval function.
		/// </summary>
		public Object Value;

		/// <summary>
		/// A tag with additional info
		/// </summary>
		public Object Tag;
		#endregion

		#region Constructors/Destructor
		/// <summary>
		/// This constructor should be used with object attributes.
		/// </summary>
		/// <param name="name">The name of the attribute.</param>
		/// <param name="ivalue">The default value of the attribute.</param>
		public ElementAttribute(string name, Object ivalue)
		{
			this.Name = name;
			this.Value = ivalue;
			// Type.Missing marks that no tag was supplied, as opposed to a null tag.
			this.Tag = System.Type.Missing;
		}

		/// <summary>
		/// This constructor should be used with string attributes although it will work fine with all types.
		/// </summary>
		/// <param name="name">The name of the attribute.</param>
		/// <param name="ivalue">The default value of the attribute.</param>
		public ElementAttribute(string name, String ivalue)
		{
			this.Name = name;
			this.Value = ivalue;
			this.Tag = System.Type.Missing;
		}

		/// <summary>
		/// This constructor should be used with string attributes that have no default value (an empty string).
		/// </summary>
		/// <param name="name">The name of the attribute.</param>
		public ElementAttribute(string name) : this(name, String.Empty)
		{
		}
		#endregion //Constructors/Destructor
	}

	/// <summary>
	/// This class is a base for other attributes
	/// </summary>
	public abstract class BaseAbstractAttribute : IAttribute
	{
		/// <summary>
		/// The name of the attribute.
		/// </summary>
		private string _name;
		
		/// <summary>
		/// The default value of the attribute. It is typed as an object and
		/// should be statically converted to the appropriate type in the Eval function.
		/// </summary>
		private object _value;
		
		/// <summary>
		/// A tag with additional info
		/// </summary>
		private object _tag;

		public abstract XmlElement ConvertToXmlElement(XmlDocument dom);

		public string Name { get {return _name;} }
		
		public object Value { get { return _value; } set { _value = value; } }
		
		public object Tag { get { return _tag; } set { _tag = value; } }

		public BaseAbstractAttribute()
		{
		}

		public BaseAbstractAttribute(string name, object ivalue)
		{
			_name = name;
			_value = ivalue;
			_tag = System.Type.Missing;
		}

		public BaseAbstractAttribute(string name, object ivalue, object tag)
		{
			_name = name;
			_value = ivalue;
			_tag = tag;
		}

		public void Eval(string val)
		{
			// Blank or whitespace-only input leaves the default value untouched; other input is
			// stored trimmed, as a string.
			if (val.Trim()!=String.Empty)
				Value = val.Trim();
		}
	}

	/// <summary>
	/// This class should be used to hold an plain string attribute.
	/// </summary>
	public sealed class Attribute : BaseAbstractAttribute
	{
		public Attribute(){}
		public Attribute(string name, object ivalue) : base(name,  ivalue){}
		public Attribute(string name, object ivalue, object tag) : base(name, ivalue, tag){}
		
		public override System.Xml.XmlElement ConvertToXmlElement(XmlDocument dom)
		{
			// The element name is the lowercased attribute name, so the name must be a valid XML
			// name.
			XmlElement element = dom.CreateElement(Name.ToLower());
			// Only checked in debug builds; in release a null value throws on ToString.
			System.Diagnostics.Debug.Assert(Value!=null, "attribute "+Name+" can't be null!");
			element.InnerText = Value.ToString();
			return element;
		}
	}

	/// <summary>
	/// This class should be used to hold an plain string attribute.
	/// </summary>
	public sealed class AttributePreformattedText : BaseAbstractAttribute
	{
		public AttributePreformattedText(){}
		public AttributePreformattedText(string name, object ivalue) : base(name,  ivalue){}
		public AttributePreformattedText(string name, object ivalue, object tag) : base(name, ivalue, tag){}
		
		public override System.Xml.XmlElement ConvertToXmlElement(XmlDocument dom)
		{
			XmlElement element = dom.CreateElement(Name.ToLower());
			System.Diagnostics.Debug.Assert(Value!=null, "attribute "+Name+" can't be null!");

			string text = Value.ToString();
			XmlElement par = dom.CreateElement("p");

			// Splits the text on CRLF into one p element per line, e.g. "a\r\nb" gives
			// <p>a</p><p>b</p>; bare LF does not split.
			int s=0;
			while(true)
			{
				int j = text.IndexOf("\r\n", s);
				if (j==-1) break;

				// Each line fills its own new p, created after the previous one is appended.
				par.InnerText = text.Substring(s, j-s);
				element.AppendChild(par);
				par = dom.CreateElement("p");
				s = j+2;
			}

			// The trailing piece is always added, so text ending in CRLF yields a final empty p.
			par.InnerText = text.Substring(s);
			element.AppendChild(par);

			return element;
		}
	}

	#endregion //Custom attributes support
}
