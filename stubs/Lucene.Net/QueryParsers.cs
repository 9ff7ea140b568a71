// Stand-in for Lucene.Net 2.9 (not served): Lucene.Net.QueryParsers, handing on to the classic
// query parser of Lucene.Net.QueryParser 4.8.
extern alias LN;
using System;
using Lucene.Net.Analysis;
using Lucene.Net.Search;
using LNClassic = LN::Lucene.Net.QueryParsers.Classic;

namespace Lucene.Net.QueryParsers
{
    public class QueryParser
    {
        public enum Operator { OR, AND }

        private readonly LNClassic.QueryParser inner;

        public QueryParser(Util.Version matchVersion, string field, Analyzer analyzer)
            : this(new LNClassic.QueryParser(matchVersion.Inner, field, analyzer.Inner))
        {
        }

        internal QueryParser(LNClassic.QueryParser inner)
        {
            this.inner = inner;
        }

        public void SetDefaultOperator(Operator op)
        {
            inner.DefaultOperator = op == Operator.AND ? LNClassic.Operator.AND : LNClassic.Operator.OR;
        }

        public void SetAllowLeadingWildcard(bool allowLeadingWildcard)
        {
            inner.AllowLeadingWildcard = allowLeadingWildcard;
        }

        public void SetMultiTermRewriteMethod(MultiTermQuery.RewriteMethod method)
        {
            inner.MultiTermRewriteMethod = method.Inner;
        }

        /// <exception cref="ParseException">The text is no valid query.</exception>
        public Query Parse(string query)
        {
            try
            {
                return new Query(inner.Parse(query));
            }
            catch (LNClassic.ParseException e)
            {
                throw new ParseException(e.Message, e);
            }
        }
    }

    public class MultiFieldQueryParser : QueryParser
    {
        public MultiFieldQueryParser(Util.Version matchVersion, string[] fields, Analyzer analyzer)
            : base(new LNClassic.MultiFieldQueryParser(matchVersion.Inner, fields, analyzer.Inner))
        {
        }
    }

    public class ParseException : Exception
    {
        public ParseException(string message, Exception innerException) : base(message, innerException)
        {
        }
    }
}
