/*
 * Turns one file path into a FileDocument and writes it to the index. A path missing from the
 * table of existing entries is added. A known path is deleted and re-added only when its stored
 * entry reports a change, and is otherwise left alone.
 */
using System.IO;
using Lucene.Net.Index;

namespace GALRIRIX.GARTARO.Search
{
    public class IndexFile : IndexDocument
    {
        public IndexFile(DirectoryIndex _dirRoot, string _path) : base(_dirRoot, _path) { }

        protected override void DoIndex(DirectoryIndex _dirRoot, string _path)
        {
            FileInfo file = new FileInfo(_path);
            FileDocument dFile = FileDocument.CreateDocument(_dirRoot, file);

            if (IsNew(dFile))
            {
                Log(string.Format("Индексируем документ {0}", dFile.Path));
                AddIndex(dFile);
            }
            else
            {
                if (IsModify(dFile))
                {
                    Log(string.Format("Переиндексируем документ {0}", dFile.Path));
                    // внесем изменения
                    _writer.DeleteDocuments(new Term("path", dFile.Path));
                    AddIndex(dFile);
                }
            }
        }

        protected override void AddIndex(DocumentBase doc)
        {
            // в этом случае полностью обновим информацию
            FileDocument.LoadContent((FileDocument)doc);
            _writer.AddDocument(doc.Document);
        }

        /// <summary>
        /// Возвращает признак, что после добавления в индекс был изменен документ
        /// </summary>
        /// <param name="doc"></param>
        /// <returns></returns>
        private bool IsModify(FileDocument doc)
        {
            FileDocument dItem = _docs[doc.PathLower] as FileDocument;
            // A missing entry, or one that is not a FileDocument, never triggers reindexing.
            if (dItem != null) return dItem.IsModify(doc);
            return false;
        }
    }
}
