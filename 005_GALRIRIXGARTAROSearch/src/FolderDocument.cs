/*
 * Represents an indexed folder. CreateDocument stores the same group, name and relative path
 * fields as a file, without modify, size or content, and keeps the DirectoryInfo on the instance.
 */
using System.IO;
using Lucene.Net.Documents;

namespace GALRIRIX.GARTARO.Search
{
	public class FolderDocument : DocumentBase
	{
		/// <summary>
		/// Set only by the two-argument constructor. Instances rebuilt from a search hit through
		/// Create leave it null.
		/// </summary>
		public DirectoryInfo Folder { get; protected set; }

        public FolderDocument(Document document)
            : base(document)
        {
        }

        public FolderDocument(Document document, DirectoryInfo folder)
            : this(document)
        {
            Folder = folder;
        }
        
        public static FolderDocument CreateDocument(DirectoryIndex dirRoot, DirectoryInfo f)
        {
            Document doc = new Document();
            doc.Add(new Field(GROUP, ((byte)dirRoot.Group).ToString(), Field.Store.YES, Field.Index.NOT_ANALYZED));
            doc.Add(new Field(NAME, f.Name, Field.Store.YES, Field.Index.ANALYZED));
            doc.Add(new Field(PATH, GetRelativePath(f.FullName, dirRoot.Info.FullName), Field.Store.YES, Field.Index.NOT_ANALYZED));
            return new FolderDocument(doc, f);
        }
	}
}
