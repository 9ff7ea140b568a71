/*
 * Serializable settings for the massa import. The XML attributes map the inherited columns and
 * options to ColumnFormats and options elements. The offered file types come from one static list
 * that holds a single Xls Specification. New columns are created as massa ColumnFormat, so they
 * resolve parsers through PredefinedMassa.
 */
using System.Collections;
using System.Xml.Serialization;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
	[System.Serializable]
	[XmlInclude( typeof( ColumnFormat ) )]
	[XmlInclude( typeof( Options ) )]
    [XmlRoot(Namespace = "Settings")]
	public class Settings : SettingsBase
	{
        /// <summary>
        /// Exposes the inherited columns list for XML, with each item deserialized as a massa
        /// ColumnFormat.
        /// </summary>
        [XmlArrayItem(typeof(ColumnFormat))]
        [XmlArray(ElementName = "ColumnFormats")]
        public ArrayList columns_for_save { get { return columns; } set { columns = value; } }

        /// <summary>
        /// Casts the inherited options to Options; the constructor makes sure a default Options is
        /// present.
        /// </summary>
        [XmlElement("options")]
		public Options options_for_save { get { return (Options)options; } set { options = value; } }
		public override void FixParsers()
		{
			base.FixParsers();
		}
		public Settings() {
			options = new Options();
		}
        [XmlIgnore]
        public override ArrayList Possibilities { get { return PossibilitiesStatic; } }
		private static ArrayList PossibilitiesStatic_;
		/// <summary>
		/// Built once on first access and shared by all massa Settings instances and by
		/// TypeSpecificationStatic.
		/// </summary>
		public static ArrayList PossibilitiesStatic
		{
			get
			{
				if( PossibilitiesStatic_ == null )
				{
					PossibilitiesStatic_ = new ArrayList();
                    PossibilitiesStatic_.Add(new GALRIRIX.Economic.Import.Xls.Specification());
				}
				return PossibilitiesStatic_;
			}
		}
		public override ColumnFormatBase CreateColumn() { return new ColumnFormat(); }
		/// <summary>
		/// Hides SettingsBase.Load so the caller gets a typed massa Settings back.
		/// </summary>
		public static new Settings Load( string filename ) { return (Settings)SettingsBase.Load( filename, typeof( Settings ) ); }
	}
}
