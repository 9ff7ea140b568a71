/*
 * Serializable import settings for subjects. Column formats, options and the natural-person
 * checker are saved to and loaded from XML. The static list of supported source specifications is
 * also used by TypeSpecificationStatic for extension checks.
 */
using System;
using Xceed.Grid;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Import.CSVTools;
using GALRIRIX.Economic.Import.Xls;
using System.Xml.Serialization;
using System.Collections;

namespace GALRIRIX.Economic.Subjects.Import
{
    /// <summary>
    /// The XmlInclude list tells XmlSerializer which concrete types may appear in the untyped
    /// ArrayList and in the base-typed members.
    /// </summary>
    [Serializable]
    [XmlRoot(Namespace = "Settings")]
    [XmlInclude(typeof(ColumnFormat))]
    [XmlInclude(typeof(CSVProperties))]
    [XmlInclude(typeof(NaturalPerson_Checker))]
    [XmlInclude(typeof(Options))]
    public class Settings : SettingsBase
    {
        /// <summary>
        /// A public field, so XmlSerializer saves the checker's four flags together with the
        /// settings.
        /// </summary>
        public NaturalPerson_Checker natural_person_checker = new NaturalPerson_Checker();
        public Settings()
        {
            // Replaces the options with the subject-specific Options, so the cast in
            // options_for_save succeeds on a freshly built object.
            options = new Options();
        }

        /// <summary>
        /// Exposes the base column list to XmlSerializer as ColumnFormats items of type
        /// ColumnFormat. The setter hands the deserialized list straight back to the base.
        /// </summary>
        [XmlArray(ElementName = "ColumnFormats")]
        [XmlArrayItem(typeof(ColumnFormat))]
        public ArrayList columns_for_save
        {
            get
            {
                return base.columns;
            }
            set
            {
                base.columns = value;
            }
        }
   
        /// <summary>
        /// Casts on read, so an options value of another OptionsBase type makes serialization throw
        /// InvalidCastException.
        /// </summary>
        [XmlElement("options")]
        public Options options_for_save
        {
            get
            {
                return (Options) options;
            }
            set
            {
                options = value;
            }
        }

        [XmlIgnore]
        public override ArrayList Possibilities
        {
            get
            {
                return PossibilitiesStatic;
            }
        }

        private static ArrayList possibilities;

        /// <summary>
        /// Built on first access and then reused. The order is Xls, XML, CSV_AO, CSV, then
        /// OpeOfficeCSV.
        /// </summary>
        public static ArrayList PossibilitiesStatic
        {
            get
            {
                if (possibilities == null)
                {
                    possibilities = new ArrayList();
                    possibilities.Add(new GALRIRIX.Economic.Import.Xls.Specification());
                    possibilities.Add(new XML.Specification());
                    possibilities.Add(new CSV_AO.Specification());
                    possibilities.Add(new CSV.Specification());
                    possibilities.Add(new OpeOfficeCSV.Specification());
                }
                return possibilities;
            }
        }

        public override ColumnFormatBase CreateColumn()
        {
            return new ColumnFormat();
        }

        /// <summary>
        /// Passes three parser pairs to the base helper in this fixed order.
        /// </summary>
        public override void FixParsers()
        {
            base.FixParserByParser(ShortNameFormat.Instance, LastFirstMiddleNameParser.Instance);
            base.FixParserByParser(NameFormat.Instance, ShortNameFormat.Instance);
            base.FixParserByParser(ShortNameFormat.Instance, NameFormat.Instance);
        }

        /// <summary>
        /// Deserializes through the base with this type, so the XmlInclude list applies; the cast
        /// returns the concrete Settings.
        /// </summary>
        public static Settings Load(string filename)
        {
            return (Settings)SettingsBase.Load(filename, typeof(Settings));
        }
    }
}
