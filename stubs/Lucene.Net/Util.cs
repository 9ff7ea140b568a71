// Stand-in for Lucene.Net 2.9 (not served): Lucene.Net.Util.Version, handing on to Lucene.Net 4.8.
extern alias LN;

namespace Lucene.Net.Util
{
    /// <summary>The 2.9 match version; every one of them runs on the served 4.8 engine.</summary>
    public sealed class Version
    {
        public static readonly Version LUCENE_29 = new Version();

        private Version()
        {
        }

        internal LN::Lucene.Net.Util.LuceneVersion Inner
        {
            get { return LN::Lucene.Net.Util.LuceneVersion.LUCENE_48; }
        }
    }
}
