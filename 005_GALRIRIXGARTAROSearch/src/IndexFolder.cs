/*
 * Adds a folder as a FolderDocument only when its path is absent from the existing-entries table.
 * A folder that is already indexed is never updated or re-added.
 */
using System.IO;

namespace GALRIRIX.GARTARO.Search
{
    public class IndexFolder : IndexDocument
    {
        public IndexFolder(DirectoryIndex _dirRoot, string _path) : base(_dirRoot, _path) { }

        protected override void DoIndex(DirectoryIndex _dirRoot, string _path)
        {
            DirectoryInfo dir = new DirectoryInfo(_path);
            FolderDocument dFile = FolderDocument.CreateDocument(_dirRoot, dir);

            if (IsNew(dFile))
            {
                Log(string.Format("Индексируем папку {0}", dFile.Path));
                AddIndex(dFile);
            }
        }
    }
}
