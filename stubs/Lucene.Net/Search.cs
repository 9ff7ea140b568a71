// Stand-in for Lucene.Net 2.9 (not served): Lucene.Net.Search, handing on to Lucene.Net 4.8.
extern alias LN;
using Lucene.Net.Documents;
using Lucene.Net.Index;
using Lucene.Net.Store;
using LNSearch = LN::Lucene.Net.Search;

namespace Lucene.Net.Search
{
    public class Query
    {
        internal LNSearch.Query Inner { get; private set; }

        internal Query(LNSearch.Query inner)
        {
            Inner = inner;
        }

        /// <summary>Expands wildcard and prefix terms into the terms the index holds.</summary>
        public Query Rewrite(IndexReader reader)
        {
            return new Query(Inner.Rewrite(reader.Inner));
        }

        public override string ToString()
        {
            return Inner.ToString();
        }
    }

    public class BooleanClause
    {
        public enum Occur { MUST }
    }

    public class BooleanQuery : Query
    {
        public BooleanQuery() : base(new LNSearch.BooleanQuery())
        {
        }

        public static void SetMaxClauseCount(int maxClauseCount)
        {
            LNSearch.BooleanQuery.MaxClauseCount = maxClauseCount;
        }

        /// <summary>
        /// The occur argument is ignored, so every clause is added as MUST, and Occur has only that
        /// member, unlike 2.9, where SHOULD and MUST_NOT also exist.
        /// </summary>
        public void Add(Query query, BooleanClause.Occur occur)
        {
            ((LNSearch.BooleanQuery)Inner).Add(query.Inner, LNSearch.Occur.MUST);
        }
    }

    public class TermQuery : Query
    {
        public TermQuery(Term term) : base(new LNSearch.TermQuery(term.Inner))
        {
        }
    }

    public abstract class MultiTermQuery : Query
    {
        public static readonly RewriteMethod SCORING_BOOLEAN_QUERY_REWRITE = new RewriteMethod(LNSearch.MultiTermQuery.SCORING_BOOLEAN_QUERY_REWRITE);

        private MultiTermQuery() : base(null)
        {
        }

        public sealed class RewriteMethod
        {
            internal LNSearch.MultiTermQuery.RewriteMethod Inner { get; private set; }

            internal RewriteMethod(LNSearch.MultiTermQuery.RewriteMethod inner)
            {
                Inner = inner;
            }
        }
    }

    public class ScoreDoc
    {
        public int doc;
        public float score;
    }

    /// <summary>
    /// Only the hits are carried here, while 2.9's TopDocs also gives totalHits.
    /// </summary>
    public class TopDocs
    {
        public ScoreDoc[] scoreDocs;
    }

    public class IndexSearcher
    {
        private readonly LNSearch.IndexSearcher inner;
        private readonly LN::Lucene.Net.Index.DirectoryReader ownReader;

        /// <summary>
        /// readOnly is ignored, since the 4.8 reader opened here never changes the index.
        /// </summary>
        public IndexSearcher(Directory directory, bool readOnly)
        {
            ownReader = LN::Lucene.Net.Index.DirectoryReader.Open(directory.Inner);
            inner = new LNSearch.IndexSearcher(ownReader);
        }

        public IndexSearcher(IndexReader reader)
        {
            inner = new LNSearch.IndexSearcher(reader.Inner);
        }

        /// <summary>The n best hits, by score.</summary>
        public TopDocs Search(Query query, int n)
        {
            LNSearch.TopDocs found = inner.Search(query.Inner, n);
            ScoreDoc[] hits = new ScoreDoc[found.ScoreDocs.Length];
            for (int i = 0; i < hits.Length; i++)
                hits[i] = new ScoreDoc { doc = found.ScoreDocs[i].Doc, score = found.ScoreDocs[i].Score };
            return new TopDocs { scoreDocs = hits };
        }

        public Document Doc(int i)
        {
            return new Document(inner.Doc(i));
        }

        /// <summary>Closes the reader only where this searcher opened it.</summary>
        public void Close()
        {
            if (ownReader != null) ownReader.Dispose();
        }
    }
}
