/*
 * Request passed to FullTextSearcher: a query string and the result groups to search. The
 * single-group constructor wraps its group in a one-element array, and values are set only at
 * construction or by subclasses.
 */
namespace GALRIRIX.GARTARO.Search 
{
    public class SearchArgs
    {
        /// <summary>
        /// Запрос
        /// </summary>
        public string Query { get; protected set; }
        /// <summary>
        /// Выбранные для поиска группы
        /// </summary>
        public SearchResultGroup[] Groups { get; protected set; }

        public SearchArgs(string query, SearchResultGroup group) : this(query, new SearchResultGroup[] { group }) { }

        public SearchArgs(string query, SearchResultGroup[] group)
        {
            Query  = query;
            Groups = group;
        }
    }
}
