/*
 * Models a blank page as a background image path plus a list of fields, where each field carries
 * font, colour and two sets of text lines. Setters on the page, field and line classes skip equal
 * values, record the property name with the old and new value through
 * History.Instance.AddHistoryItem, then raise OnChange. PageSpecification reads and writes itself
 * as one Page element and hands each field to FieldSpecification.ToXml and FromXml. Those methods
 * write and read the Line elements of both locations with invariant-culture numbers. Clone gives a
 * field fresh line objects and no subscribers.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace GALRIRIX.PrintEnvelope.CustomBlank
{
	/// <summary>
	/// Страница бланка: фоновое изображение и поля. В XML пишется элементом Page.
	/// </summary>
	public class PageSpecification : IPageSpecification, IXmlSerializable
	{
		/// <summary>
		/// Raised after a real background path change and after every AddField or RemoveField call;
		/// ReadXml assigns fields directly and raises nothing.
		/// </summary>
		public event EventHandler OnChange;

		private string backgroundImagePath = string.Empty;
		/// <summary>
		/// WriteXml casts every entry to FieldSpecification, so only that class or
		/// PostIndexSpecification can be saved from this list.
		/// </summary>
		private ArrayList fields = new ArrayList();

		public string BackgroundImagePath
		{
			get { return backgroundImagePath; }
			set
			{
				// An equal value leaves both the history and the subscribers untouched.
				if (backgroundImagePath == value) return;
				// Recorded before the assignment, so the history item still receives the previous
				// path.
				History.Instance.AddHistoryItem(this, "BackgroundImagePath", backgroundImagePath, value);
				backgroundImagePath = value;
				RaiseOnChange();
			}
		}

		/// <summary>
		/// Returns the live list, not a copy; changes made through it raise no OnChange and record
		/// no history.
		/// </summary>
		public IList Fields { get { return fields; } }

		public IFieldSpecification AddField(IFieldSpecification field)
		{
			// ArrayList accepts the same object twice, and the add records no history item.
			fields.Add(field);
			RaiseOnChange();
			return field;
		}

		public void RemoveField(IFieldSpecification field)
		{
			// ArrayList.Remove drops only the first occurrence and ignores an absent field, but
			// OnChange is raised in every case.
			fields.Remove(field);
			RaiseOnChange();
		}

		private void RaiseOnChange()
		{
			if (OnChange != null) OnChange(this, EventArgs.Empty);
		}

		#region IXmlSerializable Members
		public XmlSchema GetSchema() { return null; }

		/// <summary>
		/// Reads one Page element and leaves the reader after it.
		/// </summary>
		public void ReadXml(XmlReader reader)
		{
			reader.MoveToContent();
			// XNode.ReadFrom consumes the whole current element and leaves the reader after it.
			XElement page = (XElement)XNode.ReadFrom(reader);
			// A missing BackgroundImagePath element gives an empty path instead of null.
			backgroundImagePath = (string)page.Element("BackgroundImagePath") ?? string.Empty;
			// Loaded fields are appended to those already in the list, with no history items and
			// no OnChange.
			foreach (XElement field in page.Elements("Field"))
				fields.Add(FieldSpecification.FromXml(field));
		}

		public void WriteXml(XmlWriter writer)
		{
			// Fields are written in list order, one Field element each, after the
			// BackgroundImagePath element.
			new XElement("Page",
				new XElement("BackgroundImagePath", BackgroundImagePath),
				fields.Cast<FieldSpecification>().Select(f => f.ToXml())).WriteTo(writer);
		}
		#endregion
	}

	/// <summary>
	/// Поле бланка: шрифт, цвет и линии, на которые ложится текст
	/// </summary>
	public class FieldSpecification : IFieldSpecification
	{
		/// <summary>
		/// Raised only by Set; replacing NormalLocation or ExtraLocation raises nothing and records
		/// no history.
		/// </summary>
		public event EventHandler OnChange;

		private Color color = Color.Black;
		private float maxFontHeight = 5;
		private float minFontHeight = 3;
		private string fontName = "Verdana";
		private bool bold;
		private bool italic;
		private bool tryNormal = true;
		private bool enabled = true;
		private string name = string.Empty;
		private bool isCloned;
		/// <summary>
		/// Both locations start empty, and FromXml adds the loaded lines into these same instances.
		/// </summary>
		private ITextLocation normalLocation = new TextLocation();
		private ITextLocation extraLocation = new TextLocation();

		public Color Color { get { return color; } set { Set("Color", ref color, value); } }
		public float MaxFontHeight { get { return maxFontHeight; } set { Set("MaxFontHeight", ref maxFontHeight, value); } }
		public float MinFontHeight { get { return minFontHeight; } set { Set("MinFontHeight", ref minFontHeight, value); } }
		public string FontName { get { return fontName; } set { Set("FontName", ref fontName, value); } }
		public bool Bold { get { return bold; } set { Set("Bold", ref bold, value); } }
		public bool Italic { get { return italic; } set { Set("Italic", ref italic, value); } }
		public bool TryNormal { get { return tryNormal; } set { Set("TryNormal", ref tryNormal, value); } }
		public bool Enabled { get { return enabled; } set { Set("Enabled", ref enabled, value); } }
		public string Name { get { return name; } set { Set("Name", ref name, value); } }
		public bool IsCloned { get { return isCloned; } set { Set("IsCloned", ref isCloned, value); } }
		public ITextLocation NormalLocation { get { return normalLocation; } set { normalLocation = value; } }
		public ITextLocation ExtraLocation { get { return extraLocation; } set { extraLocation = value; } }

		/// <summary>
		/// object.Equals compares the boxed values, so setting Bold to true twice records one
		/// history item and raises OnChange once. The old value is recorded before the field is
		/// overwritten.
		/// </summary>
		private void Set<T>(string property, ref T field, T value)
		{
			if (Equals(field, value)) return;
			History.Instance.AddHistoryItem(this, property, field, value);
			field = value;
			if (OnChange != null) OnChange(this, EventArgs.Empty);
		}

		public IFieldSpecification Clone()
		{
			// MemberwiseClone copies every field, including the event delegate and the location
			// references, so both are replaced next.
			FieldSpecification clone = (FieldSpecification)MemberwiseClone();
			clone.OnChange = null;
			// Each location is copied deeply, so moving a line in the clone leaves the original's
			// lines where they are.
			clone.normalLocation = normalLocation.Clone();
			clone.extraLocation = extraLocation.Clone();
			return clone;
		}

		public override string ToString()
		{
			return Name;
		}

		internal XElement ToXml()
		{
			// The Type attribute lets FromXml rebuild a PostIndexSpecification. Colour is saved as
			// its ARGB integer, and the floats use invariant culture, so 4.5 is always written
			// "4.5".
			return new XElement("Field",
				new XAttribute("Type", this is PostIndexSpecification ? "PostIndex" : "Text"),
				new XElement("Name", Name), new XElement("Color", Color.ToArgb()),
				new XElement("MaxFontHeight", Invariant(MaxFontHeight)), new XElement("MinFontHeight", Invariant(MinFontHeight)),
				new XElement("FontName", FontName), new XElement("Bold", Bold), new XElement("Italic", Italic),
				new XElement("TryNormal", TryNormal), new XElement("Enabled", Enabled), new XElement("IsCloned", IsCloned),
				new XElement("NormalLocation", LinesToXml(NormalLocation)),
				new XElement("ExtraLocation", LinesToXml(ExtraLocation)));
		}

		internal static FieldSpecification FromXml(XElement e)
		{
			// Any other Type value, including a missing attribute, yields a plain
			// FieldSpecification.
			FieldSpecification f = (string)e.Attribute("Type") == "PostIndex" ? new PostIndexSpecification() : new FieldSpecification();
			// Backing fields are assigned directly, so loading records no history. A missing
			// Color, Bold or similar element makes the explicit conversion throw, and a missing
			// font height makes float.Parse throw.
			f.name = (string)e.Element("Name");
			f.color = Color.FromArgb((int)e.Element("Color"));
			f.maxFontHeight = ParseFloat(e.Element("MaxFontHeight"));
			f.minFontHeight = ParseFloat(e.Element("MinFontHeight"));
			f.fontName = (string)e.Element("FontName");
			f.bold = (bool)e.Element("Bold");
			f.italic = (bool)e.Element("Italic");
			f.tryNormal = (bool)e.Element("TryNormal");
			f.enabled = (bool)e.Element("Enabled");
			f.isCloned = (bool)e.Element("IsCloned");
			// A missing location element leaves that location empty.
			LinesFromXml(e.Element("NormalLocation"), f.normalLocation);
			LinesFromXml(e.Element("ExtraLocation"), f.extraLocation);
			return f;
		}

		private static string Invariant(float v) { return v.ToString(CultureInfo.InvariantCulture); }

		private static float ParseFloat(XElement e) { return float.Parse((string)e, CultureInfo.InvariantCulture); }

		private static object[] LinesToXml(ITextLocation location)
		{
			// Each line becomes a Line element with X, Y, Length and Enabled attributes. The
			// object array lets the XElement constructor add them as children, and an empty
			// location gives an empty element.
			return location.Lines.Cast<ITextLineLocation>().Select(l => (object)new XElement("Line",
				new XAttribute("X", Invariant(l.X)), new XAttribute("Y", Invariant(l.Y)),
				new XAttribute("Length", Invariant(l.Length)), new XAttribute("Enabled", l.Enabled))).ToArray();
		}

		private static void LinesFromXml(XElement e, ITextLocation location)
		{
			if (e == null) return;
			foreach (XElement l in e.Elements("Line"))
			{
				// Values go through the line's property setters, so each one that differs from the
				// defaults (0 for coordinates, true for Enabled) records a history item.
				TextLineLocation line = new TextLineLocation();
				line.X = float.Parse((string)l.Attribute("X"), CultureInfo.InvariantCulture);
				line.Y = float.Parse((string)l.Attribute("Y"), CultureInfo.InvariantCulture);
				line.Length = float.Parse((string)l.Attribute("Length"), CultureInfo.InvariantCulture);
				// A missing attribute makes these conversions throw, and the lines read before the
				// failure stay added.
				line.Enabled = (bool)l.Attribute("Enabled");
				location.Add(line);
			}
		}
	}

	/// <summary>
	/// Поле почтового индекса: печатается цифрами для машинной обработки, линия одна
	/// </summary>
	public class PostIndexSpecification : FieldSpecification
	{
	}

	/// <summary>
	/// Набор линий поля
	/// </summary>
	public class TextLocation : ITextLocation
	{
		private IList lines = new ArrayList();

		/// <summary>
		/// The setter replaces the list wholesale, and Clone later copies whatever it holds.
		/// </summary>
		public IList Lines { get { return lines; } set { lines = value; } }

		public void Add(ITextLineLocation textLocation) { lines.Add(textLocation); }

		public void Remove(ITextLineLocation textLocation) { lines.Remove(textLocation); }

		/// <summary>
		/// Every line is copied through its own Clone, so the two locations share no line objects.
		/// </summary>
		public ITextLocation Clone()
		{
			TextLocation clone = new TextLocation();
			foreach (ITextLineLocation line in lines)
				clone.Add(line.Clone());
			return clone;
		}
	}

	/// <summary>
	/// Линия текста: начало, длина (мм) и видимость
	/// </summary>
	public class TextLineLocation : ITextLineLocation
	{
		public event EventHandler OnChange;

		/// <summary>
		/// Просьба выделить линию в редакторе
		/// </summary>
		public event EventHandler OnSelect;

		private float x;
		private float y;
		private float length;
		private bool enabled = true;

		public float X { get { return x; } set { Set("X", ref x, value); } }
		public float Y { get { return y; } set { Set("Y", ref y, value); } }
		public float Length { get { return length; } set { Set("Length", ref length, value); } }
		public bool Enabled { get { return enabled; } set { Set("Enabled", ref enabled, value); } }

		private void Set<T>(string property, ref T field, T value)
		{
			// Follows the same rule as FieldSpecification.Set: equal values are skipped, and the
			// history item comes before the assignment.
			if (Equals(field, value)) return;
			History.Instance.AddHistoryItem(this, property, field, value);
			field = value;
			if (OnChange != null) OnChange(this, EventArgs.Empty);
		}

		/// <summary>
		/// TextLineShape subscribes here and forwards the request to view.Select.
		/// </summary>
		public void Select()
		{
			if (OnSelect != null) OnSelect(this, EventArgs.Empty);
		}

		public ITextLineLocation Clone()
		{
			// MemberwiseClone copies both event delegates, so they are cleared so the clone does
			// not notify the original's listeners.
			TextLineLocation clone = (TextLineLocation)MemberwiseClone();
			clone.OnChange = null;
			clone.OnSelect = null;
			return clone;
		}
	}
}
