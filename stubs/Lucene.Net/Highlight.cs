// Stand-in for Lucene.Net 2.9 (not served): the highlighter (Lucene.Net.Highlight), handing on
// to Lucene.Net.Highlighter 4.8.
extern alias LN;
using Lucene.Net.Analysis;
using Lucene.Net.Search;
using LNHighlight = LN::Lucene.Net.Search.Highlight;

namespace Lucene.Net.Highlight
{
    /// <summary>Marks the query's terms with &lt;B&gt; and &lt;/B&gt;.</summary>
    public class SimpleHTMLFormatter
    {
        internal LNHighlight.SimpleHTMLFormatter Inner { get; private set; }

        public SimpleHTMLFormatter()
        {
            Inner = new LNHighlight.SimpleHTMLFormatter();
        }
    }

    public class QueryScorer
    {
        internal LNHighlight.QueryScorer Inner { get; private set; }

        public QueryScorer(Query query)
        {
            Inner = new LNHighlight.QueryScorer(query.Inner);
        }
    }

    public class SimpleFragmenter
    {
        internal LNHighlight.SimpleFragmenter Inner { get; private set; }

        public SimpleFragmenter(int fragmentSize)
        {
            Inner = new LNHighlight.SimpleFragmenter(fragmentSize);
        }
    }

    public class Highlighter
    {
        private readonly LNHighlight.Highlighter inner;

        public Highlighter(SimpleHTMLFormatter formatter, QueryScorer fragmentScorer)
        {
            inner = new LNHighlight.Highlighter(formatter.Inner, fragmentScorer.Inner);
        }

        public void SetTextFragmenter(SimpleFragmenter fragmenter)
        {
            inner.TextFragmenter = fragmenter.Inner;
        }

        /// <summary>The best fragments of text, joined by separator.</summary>
        public string GetBestFragments(TokenStream tokenStream, string text, int maxNumFragments, string separator)
        {
            return inner.GetBestFragments(tokenStream.Inner, text, maxNumFragments, separator);
        }
    }
}
