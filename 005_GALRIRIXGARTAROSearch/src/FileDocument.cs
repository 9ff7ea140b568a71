/*
 * Represents an indexed file. CreateDocument builds a Lucene Document with group, name and
 * relative path, and adds last-write time and size only when FilterReader can read the extension.
 * LoadFields reads those back along with stored content, and IsModify compares two instances by
 * time and size so a caller can tell whether the file changed. LoadContent is a separate step that
 * reads text through FilterReader or a StreamReader and adds it as an analyzed content field. It
 * needs File to be set, as it is on instances from CreateDocument.
 */
using System;
using System.IO;
using System.Text.RegularExpressions;
using Lucene.Net.Documents;

namespace GALRIRIX.GARTARO.Search
{
	//Файл
	public class FileDocument : DocumentBase
	{
        /// <summary>
        /// This message text serves as a marker. The outer catch in LoadContent swallows exceptions
        /// carrying it, so the file stays indexed with its header fields only.
        /// </summary>
        private const string NOT_READ_ERROR = "0x8004170C";
        
        internal const string MODIFY = "modify";
        internal const string SIZE = "size";
        internal const string CONTENT = "content";

        public DateTime Modify { get; protected set; }

        public int Size { get; protected set; }

        public string Content { get; protected set; }

        public FileInfo File { get; protected set; }

        public FileDocument(Document document) : base(document)
        {
        }
        public FileDocument(Document document, FileInfo file) : this(document)
        {
            File = file;
            LoadFields();
        }

        protected override void LoadFields()
        {
            Content = ToString(Document.Get(CONTENT));
            Modify = ToDate(Document.Get(MODIFY));
            Size = ToInt(Document.Get(SIZE));
        }
        
        public bool IsModify(FileDocument doc)
        {
            // Both sides come from stored strings. A document without modify or size fields reads
            // as MinValue and 0, so it is reported as modified against any file that has them.
            if (Modify != doc.Modify)
                return true;
            if (Size != doc.Size)
                return true;
					
				return false;
        }
        
        public static FileDocument CreateDocument(DirectoryIndex dirRoot, FileInfo f)
        {
            Document doc = new Document();
            doc.Add(new Field(GROUP, ((byte)dirRoot.Group).ToString(), Field.Store.YES, Field.Index.NOT_ANALYZED));
            doc.Add(new Field(NAME, f.Name, Field.Store.YES, Field.Index.ANALYZED));
            doc.Add(new Field(PATH, GetRelativePath(f.FullName, dirRoot.Info.FullName), Field.Store.YES, Field.Index.NOT_ANALYZED));
            if (FilterReader.IsRead(f.Extension))
            {
                // The time is stored with culture-dependent ToString and read back by ToDate with
                // culture-dependent TryParse, so both steps rely on the same culture settings.
                doc.Add(new Field(MODIFY, f.LastWriteTimeUtc.ToString(), Field.Store.YES, Field.Index.NOT_ANALYZED));
                doc.Add(new Field(SIZE, f.Length.ToString(), Field.Store.YES, Field.Index.NOT_ANALYZED));
            }
            return new FileDocument(doc, f);
        }

        public static void LoadContent(FileDocument doc)
        {
            try
            {
                string content = String.Empty;
                try
                {
                    // Office lock-file names starting with ~$ raise the marker exception; the
                    // unescaped dot before the extension matches any character. For .xls/.xlsx
                    // names the exception reaches the outer catch and is swallowed, while for doc
                    // names the inner catch below retries the file as .html.
                    if (Regex.IsMatch(doc.File.Name, "\\~\\$.+.docx?", RegexOptions.IgnoreCase))
                        throw new Exception(NOT_READ_ERROR);

                    if (Regex.IsMatch(doc.File.Name, "\\~\\$.+.xlsx?", RegexOptions.IgnoreCase))
                        throw new Exception(NOT_READ_ERROR);
                    
                    if (FilterReader.IsReadDoc(doc.File.Extension))
                    {
                        using (FilterReader fileText = new FilterReader(doc.File.FullName, doc.File.Extension))
                        {
                            content = fileText.ReadToEnd();
                        }
                    }
                    else if (FilterReader.IsReadTxt(doc.File.Extension))
                    {
                        using (StreamReader fileText = new StreamReader(doc.File.FullName, System.Text.Encoding.Default))
                        {
                            content = fileText.ReadToEnd();
                        }
                    }
                }
                catch (Exception ex) //обходим ошибки индексации файлов
                {
                    // After any failure, a file whose extension contains "doc" is read again
                    // through FilterReader with the .html filter. Other extensions rethrow to the
                    // outer catch.
                    if (doc.File.Extension.Contains("doc"))
                    {
                        using (FilterReader fileText = new FilterReader(doc.File.FullName, ".html"))
                        {
                            content = fileText.ReadToEnd();
                        }
                    }
                    else throw ex;
                }
                // The field is added even when content is empty, which happens when the extension
                // is neither doc-readable nor text-readable.
                doc.Document.Add(new Field(CONTENT, content, Field.Store.YES, Field.Index.ANALYZED));
            }
            catch (Exception ex)
            {
                // Only exceptions carrying the marker are swallowed, and in that case no content
                // field is added.
                if (!ex.Message.Contains(NOT_READ_ERROR)) //Пропускаем ошибку - файл храниться только в заголовке
                    throw ex;
            }
        }
	}
}
