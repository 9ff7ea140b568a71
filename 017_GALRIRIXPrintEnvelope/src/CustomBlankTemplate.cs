/*
 * A user-defined blank with a name, a size, a blank type and a list of pages. Setting Width,
 * Height or TypeBlank records the old and new values in History.Instance and then raises OnChange,
 * and so does adding or removing a page. ReadXml and WriteXml use one fixed element order: Name,
 * Width, Height, Pages, TypeBlank.
 */
using System;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;
using System.Collections;
using GALRIRIX.PrintEnvelope.CustomBlank;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// Пользовательский бланк.
	/// Описывает его как конечный автомат.
	/// </summary>
	public class CustomBlankTemplate : ICustomBlank, IXmlSerializable
	{
		/// <summary>
		/// Состояние изменилось
		/// </summary>
		public event EventHandler OnChange;

		private string name = string.Empty;
		public string Name
		{
			get { return name; }
			set 
			{
				// A new name is neither added to the history nor reported through OnChange.
				if ( name != value )
				{
					name = value;
				}
			}
		}

		private int width = 100;
        private ETypeBlank typeBlank = ETypeBlank.Notify;
        public ETypeBlank TypeBlank
        {
          get { return typeBlank; }
          set
          {
            // There is no equality check here, so assigning the current value still adds a history
            // item and raises OnChange.
            History.Instance.AddHistoryItem(this, "TypeBlank", typeBlank, value);
            typeBlank = value;
            RaiseOnChange();
          }
        }

		public int Width
		{
			get { return width; }
			set 
			{
				if ( width != value )
				{
					// The history item is recorded before the field changes, so it captures the
					// old value, 100 by default, and the new one.
					History.Instance.AddHistoryItem ( this, "Width", width, value );
					width = value;
					RaiseOnChange();
				}
			}
		}

		private int height = 100;
		public int Height
		{
			get { return height; }
			set 
			{
				if ( height != value )
				{
					History.Instance.AddHistoryItem ( this, "Height", height, value );
					height = value;
					RaiseOnChange();
				}
			}
		}

		private ArrayList pages = new ArrayList();
		public IList Pages
		{
			get { return pages; }
		}

		public CustomBlankTemplate()
		{
		}

		public IPageSpecification AddPage ( IPageSpecification page )
		{
			pages.Add( page );
			RaiseOnChange();
			return page;
		}
		public void RemovePage ( IPageSpecification page )
		{
			// If the page is not in the list, nothing is removed, but OnChange is still raised.
			pages.Remove( page );
			RaiseOnChange();
		}

		protected void RaiseOnChange()
		{
			if ( OnChange != null )
			{
				OnChange( this, new EventArgs() );
			}
		}

		#region IXmlSerializable Members
		public XmlSchema GetSchema()
		{
			return null;
		}

		/// <summary>
		/// Fields are assigned directly, so nothing is recorded in the history and OnChange is not
		/// raised. Pages read here are appended to whatever the list already holds.
		/// </summary>
		public void ReadXml(XmlReader reader)
		{
			reader.Read();
			name = reader.ReadElementString("Name");
			width = int.Parse(reader.ReadElementString("Width"));
			height= int.Parse(reader.ReadElementString("Height"));

			// An empty <Pages/> has no end tag, so ReadStartElement consumes it whole and both the
			// loop and ReadEndElement are skipped.
			bool noPages = reader.MoveToContent() == XmlNodeType.Element && reader.IsEmptyElement;
			reader.ReadStartElement("Pages");
			while ( !noPages && reader.NodeType != XmlNodeType.EndElement )
			{
				PageSpecification page = new PageSpecification();
				page.ReadXml( reader );
				pages.Add( page );
				reader.MoveToContent();
			}
			if ( !noPages )
			{
				reader.ReadEndElement();
			}

            // Прочитать тип бланка, если он был записан
            try
            {
              // Any exception, whether from a missing element or a bad number, falls back to the
              // page count: 2 pages gives Notify, and 1 or 3 pages gives Letter.
              typeBlank = (ETypeBlank)int.Parse(reader.ReadElementString("TypeBlank"));
            }
            catch // если типа бланка нет
            {
              // исходя из количества страниц
              typeBlank = (pages.Count == 2) ? ETypeBlank.Notify : ETypeBlank.Letter;
            }
		}

		public void WriteXml(XmlWriter writer)
		{
			writer.WriteElementString("Name",Name);
			writer.WriteElementString("Width", Width.ToString());
			writer.WriteElementString("Height", Height.ToString());

			writer.WriteStartElement("Pages");
			// Each page is cast to PageSpecification, although AddPage accepts any
			// IPageSpecification.
			foreach ( PageSpecification page in Pages )
			{
				page.WriteXml( writer );
			}
			writer.WriteEndElement();

            // записать тип бланка
            writer.WriteElementString("TypeBlank", ((int)this.TypeBlank).ToString());
		}

		public override string ToString()
		{
			return Name;
		}
    
		#endregion
	}
}
