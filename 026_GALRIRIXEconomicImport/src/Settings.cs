/*
 * Defines the saved settings of an import and its column layout, persisted as XML. SettingsBase
 * keeps the source, login and line positions and writes itself with XmlSerializer under its
 * runtime type. login_pwd, the columns and the derived values are marked XmlIgnore.
 * ColumnFormatBase maps one source column to its cell parsers. It stores them as a string of
 * parser ids plus a comma-separated list of custom field names and rebuilds them when loaded.
 */
using System;
using System.IO;
using System.Text;
using System.Collections.Generic;

using System.Xml.Serialization;
using System.Collections;
using GALRIRIX.Economic.Import.CSVTools;

namespace GALRIRIX.Economic.Import
{
	[Serializable]
	public abstract class SettingsBase
	{
        public string file_name = "";
        public string info_base = "";
        public string login_name = "";
        [XmlIgnore]
        public string login_pwd = "";

        public SourceType type;
        public int saved_line;
        [XmlIgnore]
        public ArrayList columns = new ArrayList();
        public int first_line;
        public int start_page;

        public CSVProperties CsvProperty = new CSVProperties();

        [XmlIgnore]
		public OptionsBase options;
		
		/// <summary>
		/// Searches Possibilities in order for the entry whose type equals this type; the base
		/// Possibilities is empty, so here the result is null.
		/// </summary>
		[XmlIgnore]
        public TypeSpecification Specification
        {
            get
            {
                foreach (TypeSpecification spec in Possibilities)
                {
                    if (spec.type == type) return spec;
                }
                return null;
            }
        }
        [XmlIgnore]
        public virtual ArrayList Possibilities
        {
            get
            {
                return new ArrayList();
            }
        }

        [XmlIgnore]
        public string TitleForRecentUsedList
        {
            // Needs Specification to be non-null, so a subclass must list a possibility for the
            // current type.
            get { return Specification.BuildTitleForRecentUsedList(this); }
        }

        public ColumnFormatBase FindColumnForParser(ICellParser parser)
        {
            foreach (ColumnFormatBase column in columns)
            {
                // ArrayList.Contains compares with Equals, so this finds the column holding this
                // very parser object unless the parser type overrides equality.
                if (column.Parsers.Contains(parser))
                    return column;
            }
            return null;
        }
        public virtual ColumnFormatBase CreateColumn()
        {
            return null;
        }
        public virtual void FixParsers()
        {
        }
        public ColumnFormatBase FindColumnFormatByName(string name)
        {
            foreach (ColumnFormatBase col in columns)
            {
                if (String.Compare(col.Name, name) == 0)
                    return col;
            }
            return null;
        }

        protected void FixParserByParser(ICellParser parser_to, ICellParser parser_from)
        {
            ColumnFormatBase parser_to_column = FindColumnForParser(parser_to);
            ColumnFormatBase parser_from_column = FindColumnForParser(parser_from);
            // Example: if parser_from is in column "Sum" and parser_to is in no column, parser_to
            // is added to "Sum"; a parser_to that already has a column stays where it is.
            if (parser_to_column == null && parser_from_column != null)
            {
                parser_from_column.Parsers.Add(parser_to);
            }
        }

        public virtual void Save(string filename)
        {
            // Serializes under the runtime type, so Load must be given that same subclass type;
            // the StreamWriter replaces any existing file.
            XmlSerializer ser = new XmlSerializer(this.GetType());
            using (StreamWriter writer = new StreamWriter(filename))
            {
                ser.Serialize(writer, this);
            }
        }

        public static SettingsBase Load(string filename , Type type)
        {
            XmlSerializer ser = new XmlSerializer(type);
            using (StreamReader reader = new StreamReader(filename))
            {
                return (SettingsBase)ser.Deserialize(reader);
            }
        }
    }
	
	[Serializable]
	public class ColumnFormatBase {
        string CustomFieldNamesExisting = string.Empty;
        public bool IsMandatory = false;
        /// <summary>
        /// The getter lists only the custom field parsers, such as "Color,Size". The setter stores
        /// a trimmed non-empty value for ParsersAsString and ignores blanks, keeping the earlier
        /// value; a name containing a comma is split in two when loaded.
        /// </summary>
        public string CustomFieldNames
        { 
            get 
            {
                IList<string> names = new List<string>();
                foreach (ICellParser parser in Parsers)
                {
                    if (typeof(CustomFieldFormatBase).IsAssignableFrom(parser.GetType()))
                    {
                        names.Add(parser.Name);
                    }
                }
                string[] temp = new string[names.Count];
                for (int i = 0; i < names.Count; i++)
                {
                    temp[i] = names[i];
                }
                return string.Join(",", temp);
            }
            set 
            {
                string temp = value.Trim();
                if (!string.IsNullOrEmpty(temp))
                {
                    CustomFieldNamesExisting = temp;
                }
            }
        }
		public string Name = "";
		[XmlIgnore]
		public ArrayList Parsers = new ArrayList();
		public ColumnFormatBase() 
        {
                
        }
		public ColumnFormatBase(string name , ArrayList parsers , bool mandatory)
		{
			Name = name;
			Parsers = parsers;
            IsMandatory = mandatory;
		}
		
		public virtual string BuildLineParserNames()
		{
			StringBuilder line = new StringBuilder();
			foreach (ICellParser parser in Parsers)
			{
				if (line.Length != 0) line.Append(",\r\n");
				line.Append(parser.Name);
			}
			return line.ToString();
		}

		[XmlElement(ElementName="Parsers")]
		public string ParsersAsString
		{
			get
			{
				StringBuilder res = new StringBuilder();
				foreach (ICellParser parser in Parsers) res.Append(parser.Id);
				return res.ToString();
			}
			set
			{
                Stack<string> stackFieldNames = null;
                if (!string.IsNullOrEmpty(CustomFieldNamesExisting))
                {
                    stackFieldNames = new Stack<string>();
                    // Reversing before pushing leaves the first name on top, so the names are
                    // given out in list order: with "Color,Size" the first 'G' gets Color and the
                    // second gets Size; one 'G' more than there are names empties the stack, and
                    // Pop throws.
                    string[] cfNames = CustomFieldNamesExisting.Split(',');
                    Array.Reverse(cfNames);
                    foreach (string cfName in cfNames)
                        stackFieldNames.Push(cfName);
                } 

				Parsers.Clear();
				for (int i = 0; i < value.Length; i++) 
					{
						char id = value[i];
						// Ids with no parser are dropped; the base FindParserById returns null, so
						// without a subclass override every id is dropped.
						ICellParser parser = FindParserById(id);
						if (parser != null)
                        {
                            if (typeof(CustomFieldFormatBase).IsAssignableFrom(parser.GetType())
                                && stackFieldNames != null)
                            {
                                parser.Name = stackFieldNames.Pop();
                                Parsers.Add(parser);
                            }
                            else
                            {
                                Parsers.Add(parser);
                            }
                        }
					}
				return;
			}
		}

        public virtual ICellParser FindParserById(char id)
        {
            return null;
        }
	}
}
