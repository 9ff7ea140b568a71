/*
 * Answers text queries against the Lucene index folder and builds highlighted snippets for the
 * hits. Find first builds the query through UpdateQuery, which opens its own reader to rewrite it.
 * Find then opens a searcher and maps the top 100 hits to DocumentBase objects carrying their
 * scores, and each call opens and closes the store. The rewritten query stays in _query, so
 * Highlight always uses the query from the most recent Find or UpdateQuery and returns empty text
 * before either has run. Parsing and highlighting both use FileIndexer's static analyzer, so query
 * tokens match the tokens that were indexed.
 */
using System;
using System.Collections.Generic;

using Lucene.Net.Analysis;
using Lucene.Net.Search;
using Lucene.Net.Store;
using System.IO;
using Lucene.Net.Index;
using Lucene.Net.QueryParsers;
using Lucene.Net.Util;
using Lucene.Net.Highlight;


using System.Linq;
using System.Text.RegularExpressions;
using log4net;

namespace GALRIRIX.GARTARO.Search
{
    /// <summary>
    /// Проводит поиск по файловой системе
    /// </summary>
    public class FileSearcher
    {
        /// <summary>
        /// Each query term is looked up in both the name and the content field.
        /// </summary>
        private static string[] fields = new[] { "name", "content" };

        private string _dirIndex;
        private Query _query;
        protected ILog _log = LogManager.GetLogger(typeof(FileSearcher));

        public FileSearcher(string dirIndex)
        {
            _dirIndex = dirIndex;
            // This limit is static and so applies to the whole process. It is raised because the
            // scoring rewrite turns each wildcard into one clause per matching term, and past the
            // default of 1024 clauses the rewrite would throw.
            BooleanQuery.SetMaxClauseCount(Int32.MaxValue);
        }

        /// <summary>
        /// Проводит поиск по индексу
        /// </summary>
        /// <param name="query"></param>
        /// <returns></returns>
        public List<DocumentBase> Find(string query)
        {
            return Find(query, SearchResultGroup.All);
        }

        /// <summary>
        /// Проводит поиск по индексу
        /// </summary>
        /// <param name="query"></param>
        /// <param name="group"></param>
        /// <returns></returns>
        public List<DocumentBase> Find(string query, SearchResultGroup group)
        {
            // A null or empty query returns an empty list without opening the index or changing
            // _query.
            if(string.IsNullOrEmpty(query))
                return new List<DocumentBase>(); // запрос пустой

            UpdateQuery(query, group);

            FSDirectory fsDir = null;
            IndexSearcher fsSearcher = null;
            try
            {
                fsDir = FSDirectory.Open(new DirectoryInfo(_dirIndex));
                fsSearcher = new IndexSearcher(fsDir, true);

                return SearchIndex(fsSearcher);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (fsSearcher != null) fsSearcher.Close();
                if (fsDir != null) fsDir.Close();
            }
        }       

        /// <summary>
        /// Обновляет условие для поиска
        /// </summary>
        /// <param name="query"></param>
        /// <param name="group"></param>
        public void UpdateQuery(string query, SearchResultGroup group)
        {
            FSDirectory fsDir = null;
            IndexReader fsReader = null;
            try
            {
                fsDir = FSDirectory.Open(new DirectoryInfo(_dirIndex));
                fsReader = IndexReader.Open(fsDir, true);

                _query = CreateQuery(fsReader, query, group);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (fsReader != null) fsReader.Close();
                if (fsDir != null) fsDir.Close();
            }
        }

        /// <summary>
        /// Проводит поиск по указанному хранилищу
        /// </summary>
        /// <param name="searcher"></param>
        /// <returns></returns>
        private List<DocumentBase> SearchIndex(IndexSearcher searcher)
        {
            // At most the 100 best-scoring hits are returned; fewer if fewer documents match.
            var hits = searcher.Search(_query, 100).scoreDocs;
            return hits.Select(x => DocumentBase.Create(searcher.Doc(x.doc), false, x.score)).ToList();
        }

        /// <summary>
        /// Подсвечивает результаты
        /// </summary>
        /// <param name="doc"></param>
        /// <returns></returns>
        public string HighlightContent(DocumentBase doc)
        {
            return Highlight("content", doc);
        }

        /// <summary>
        /// Подсвечивает результаты
        /// </summary>
        /// <param name="doc"></param>
        /// <returns></returns>
        public string HighlightTitle(DocumentBase doc)
        {
            string value = Highlight("name", doc);
            // Falls back to the plain name when no fragment matched the query.
            return string.IsNullOrEmpty(value) ? doc.Name : value;
        }

        /// <summary>
        /// Подсвечивает результаты
        /// </summary>
        /// <param name="field"></param>
        /// <param name="doc"></param>
        /// <returns></returns>
        public string Highlight(string field, DocumentBase doc)
        {
            return Highlight(field, doc.Document.Get(field));
        }

        /// <summary>
        /// Подсвечивает результаты
        /// </summary>
        /// <param name="field"></param>
        /// <param name="text"></param>
        /// <returns></returns>
        public string Highlight(string field, string text)
        {
            // Empty when the field has no stored text or when no query has been built yet.
            if (text == null || _query == null) return string.Empty;

            Highlighter highlighter = new Highlighter(new SimpleHTMLFormatter(), new QueryScorer(_query));

            // Text is cut into fragments of about 50 characters. Up to the two best are joined
            // with "...".
            highlighter.SetTextFragmenter(new SimpleFragmenter(50));

            TokenStream tokenStream = FileIndexer.Analyzer.TokenStream(field, new StringReader(text));
            if (tokenStream == null) return string.Empty; // возможно индекс испорчен

            return Validate(highlighter.GetBestFragments(tokenStream, text, 2, "..."));
        }

        /// <summary>
        /// Формирует поисковой запрос в индекс
        /// </summary>
        /// <param name="reader"></param>
        /// <param name="queryString"></param>
        /// <param name="group"></param>
        /// <returns></returns>
        private Query CreateQuery(IndexReader reader, string queryString, SearchResultGroup group)
        {
            // парсер запросов
            QueryParser parser = new MultiFieldQueryParser(Lucene.Net.Util.Version.LUCENE_29, fields, FileIndexer.Analyzer);
            // With AND, "a b" requires both terms, and each term may match in either name or
            // content.
            parser.SetDefaultOperator(QueryParser.Operator.AND);
            parser.SetAllowLeadingWildcard(true);

            // Wildcard and prefix terms are expanded into a plain boolean query of concrete terms.
            // After the rewrite, the highlighter's QueryScorer can see those terms.
            parser.SetMultiTermRewriteMethod(MultiTermQuery.SCORING_BOOLEAN_QUERY_REWRITE);
            Query userQuery = parser.Parse(queryString);
            BooleanQuery query = new BooleanQuery();
            query.Add(userQuery, BooleanClause.Occur.MUST);

            // The group filter matches the enum's numeric value, written as text, against the
            // "group" field.
            if (group != SearchResultGroup.All)
            {
                // доработаем запрос, чтоб он учитывал тип соответствующей группы установленной пользователем                
                Query groupQuery = new TermQuery(new Term("group", ((byte)group).ToString()));
                query.Add(groupQuery, BooleanClause.Occur.MUST);
            }

            _log.DebugFormat("search query: {0}", query.ToString());
            // The rewrite expands wildcards into the terms present in the index right now, which
            // is why UpdateQuery needs an open reader. Terms added to the index later are missed
            // until the query is rebuilt.
            return query.Rewrite(reader);
        }

        /// <summary>
        /// Удаляет необходимые символы
        /// </summary>
        /// <param name="txt"></param>
        /// <returns></returns>
        private string Validate(string txt)
        {
            if (txt == null) return null;

            // Line breaks, vertical tab (0xB), non-breaking space (160) and tab all become spaces.
            // For example, "a\r\n\t b" becomes "a   b" and then "a b" after collapsing.
            txt = txt.Replace("\r\n", " ").Replace((char)0xb, ' ').Replace("\n", " ").Replace((char)160, ' ');
            txt = Regex.Replace(txt, "\t", " ");

            // Repeated because one Replace pass over three spaces still leaves two.
            while (txt.IndexOf("  ") > -1)
                txt = txt.Replace("  ", " ");

            return txt.Trim();
        }
    }
}
