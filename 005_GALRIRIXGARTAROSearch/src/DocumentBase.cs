/*
 * Wraps a stored Lucene Document as a search result and reads the name, relative path and group
 * fields in the constructor. Create parses the group field and asks DirectoryIndex whether that
 * group denotes files. It then builds a FileDocument or FolderDocument, sets Score and, if asked,
 * calls LoadFields so subclasses can read their extra stored fields. The To* helpers turn missing
 * or unparsable field text into an empty string, 0 or DateTime.MinValue.
 */
using System;
using System.IO;
using Lucene.Net.Documents;

namespace GALRIRIX.GARTARO.Search
{
    public abstract class DocumentBase : ISearchResult
    {
        internal const string GROUP = "group";

        internal const string NAME = "name";
        internal const string PATH = "path";

        public Document Document { get; protected set; }

        public float Score { get; protected set; }

        public string Name { get; protected set; }

        public string Path { get; protected set; }

        public string PathLower { get; protected set; }

        public SearchResultGroup Group { get; protected set; }
        
        public DocumentBase(Document document)
        {
            Document = document;
            Name = ToString(Document.Get(NAME));
            Path = ToString(Document.Get(PATH));
            PathLower = Path.ToLower();

            // The group field holds the enum's numeric value as text, written by CreateDocument.
            // Enum.Parse throws if the field is absent or unparsable.
            Group = (SearchResultGroup)Enum.Parse(typeof(SearchResultGroup), Document.Get(GROUP));
        }

        protected virtual void LoadFields()
        {
        }

        protected string ToString(string st)
        {
            if (String.IsNullOrEmpty(st)) return String.Empty;
            else return st;
        }
        protected int ToInt(string st)
        {
            if (String.IsNullOrEmpty(st)) return 0;
            else
            {
                int t;
                // A failed TryParse leaves t at 0, so text such as "12a" yields 0.
                Int32.TryParse(st, out t);
                return t;
            }
        }
        protected DateTime ToDate(string st)
        {
            if (String.IsNullOrEmpty(st)) return DateTime.MinValue;
            else
            {
                DateTime t;
                DateTime.TryParse(st, out t);
                return t;
            }
        }
        public static string GetRelativePath(string file, string dir)
        {
            // Every occurrence of dir is removed, not only a leading one, and the edge backslashes
            // are then trimmed. For example, file C:\a\b.txt with dir C:\a gives b.txt.
            return file.Replace(dir, "").Trim('\\');
        }
        
        public static DocumentBase Create(Document document, bool loadFields, float score = 0)
        {
            SearchResultGroup group = (SearchResultGroup)Enum.Parse(typeof(SearchResultGroup), document.Get(GROUP));
            DocumentBase dResult;
            if (DirectoryIndex.GetIsFile(group)) //if found a file
                dResult = new FileDocument(document);
            else 
                dResult = new FolderDocument(document);
                        
            dResult.Score = score;
            // Fields are loaded here, after construction has finished, so subclass overrides run
            // on a fully built object.
            if (loadFields) dResult.LoadFields();
            return dResult;
        }
    }
}
