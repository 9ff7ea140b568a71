// Stand-in for Lucene.Net 2.9 (not served): Lucene.Net.Store, handing on to Lucene.Net 4.8.
extern alias LN;
using System.IO;

namespace Lucene.Net.Store
{
    public abstract class Directory
    {
        internal LN::Lucene.Net.Store.Directory Inner { get; private set; }

        internal Directory(LN::Lucene.Net.Store.Directory inner)
        {
            Inner = inner;
            isOpen_ForNUnit = true;
        }

        public bool isOpen_ForNUnit { get; private set; }

        public void Close()
        {
            Inner.Dispose();
            isOpen_ForNUnit = false;
        }
    }

    public class FSDirectory : Directory
    {
        private FSDirectory(LN::Lucene.Net.Store.FSDirectory inner, DirectoryInfo path) : base(inner)
        {
            Path = path;
        }

        internal DirectoryInfo Path { get; private set; }

        public static FSDirectory Open(DirectoryInfo path)
        {
            return new FSDirectory(LN::Lucene.Net.Store.FSDirectory.Open(path), path);
        }
    }
}
