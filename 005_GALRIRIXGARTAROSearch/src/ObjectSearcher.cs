/*
 * Runs a text query against the Lucene index in one directory and returns one ISearchResult per
 * stored object id. Find opens a read-only DirectoryIndexReader, searches with the query that
 * QueryFind builds, and wraps each distinct hit in an ObjectBase, closing the searcher, reader and
 * directory before it returns.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Lucene.Net.Search;
using Lucene.Net.Index;
using Lucene.Net.Documents;
using Lucene.Net.Store;
using log4net;

namespace GALRIRIX.GARTARO.Search
{
    public class ObjectSearcher
    {
        private string _dirIndex;
        public ObjectSearcher(string dirIndex)
        {
            this._dirIndex = dirIndex;
        }

        public List<ISearchResult> Find(string text, SearchResultGroup group)
        {
            Dictionary<string, ISearchResult> objects = new Dictionary<string, ISearchResult>();
            DirectoryInfo info = new DirectoryInfo(this._dirIndex);
            // A missing index directory gives an empty list instead of an error.
            if (!info.Exists) 
                return new List<ISearchResult>();
            FSDirectory directory = FSDirectory.Open(info);
            using (DirectoryIndexReader index = new DirectoryIndexReader(directory, true))
            {
                IndexSearcher searcher = new IndexSearcher(index.IndexReader);
                // At most 10000 hits are read, in descending score order, so when several
                // documents share an id the one kept is the best-scoring.
                TopDocs docs = searcher.Search(this.QueryFind(text, group), 10000);
                ScoreDoc[] hits = docs.scoreDocs;
                foreach (ScoreDoc scoreDoc in hits)
                {
                    Document doc = searcher.Doc(scoreDoc.doc);
                    string id = doc.GetField(LuceneBaseWorker.IdField).StringValue();
                    if(!objects.ContainsKey(id))
                        objects.Add(id, new ObjectBase(doc, scoreDoc.score));
                }
                searcher.Close();
            }
            directory.Close();
            return new List<ISearchResult>(objects.Values);
        }

        private Query QueryFind(String queryString, SearchResultGroup group)
        {
            // Terms are matched in SearchField through the shared analyzer, all terms are required
            // by default, a term may begin with a wildcard, and wildcard terms are rewritten into
            // scoring boolean clauses. Malformed text makes Parse throw, and Find does not catch
            // it.
            var parser = new Lucene.Net.QueryParsers.QueryParser(Lucene.Net.Util.Version.LUCENE_29, LuceneBaseWorker.SearchField, LuceneBaseWorker.Analyzer);
            parser.SetDefaultOperator(Lucene.Net.QueryParsers.QueryParser.Operator.AND);
            parser.SetAllowLeadingWildcard(true);
            parser.SetMultiTermRewriteMethod(Lucene.Net.Search.MultiTermQuery.SCORING_BOOLEAN_QUERY_REWRITE);
            Query q = parser.Parse(queryString);
            BooleanQuery bool_query = new BooleanQuery();
            bool_query.Add(q, Lucene.Net.Search.BooleanClause.Occur.MUST);
            // For All no type clause is added, so documents of every group can match.
            if (group != SearchResultGroup.All)
            {
                Query typeQuery = new TermQuery(new Term(LuceneBaseWorker.TypeField, SearchResultGroupConverter.EnumToString(group)));
                bool_query.Add(typeQuery, Lucene.Net.Search.BooleanClause.Occur.MUST);
            }
            return bool_query;
        }
    }
}
