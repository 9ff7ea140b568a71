// Stand-in for Lucene.Net 2.9 (not served): Lucene.Net.Analysis with the Russian and standard
// analyzers, handing on to Lucene.Net 4.8 and Lucene.Net.Analysis.Common.
extern alias LN;
using System.IO;

namespace Lucene.Net.Analysis
{
    public abstract class Analyzer
    {
        internal LN::Lucene.Net.Analysis.Analyzer Inner { get; private set; }

        internal Analyzer(LN::Lucene.Net.Analysis.Analyzer inner)
        {
            Inner = inner;
        }

        public TokenStream TokenStream(string fieldName, TextReader reader)
        {
            return new TokenStream(Inner.GetTokenStream(fieldName, reader));
        }
    }

    public sealed class TokenStream
    {
        internal LN::Lucene.Net.Analysis.TokenStream Inner { get; private set; }

        internal TokenStream(LN::Lucene.Net.Analysis.TokenStream inner)
        {
            Inner = inner;
        }
    }
}

namespace Lucene.Net.Analysis.RU
{
    /// <summary>Russian words: lower case, Russian stop words, the Russian stemmer.</summary>
    public sealed class RussianAnalyzer : Analyzer
    {
        public RussianAnalyzer()
            : base(new LN::Lucene.Net.Analysis.Ru.RussianAnalyzer(Util.Version.LUCENE_29.Inner))
        {
        }
    }
}

namespace Lucene.Net.Analysis.Standard
{
    public sealed class StandardAnalyzer : Analyzer
    {
        public StandardAnalyzer(Util.Version matchVersion)
            : base(new LN::Lucene.Net.Analysis.Standard.StandardAnalyzer(matchVersion.Inner))
        {
        }
    }
}
