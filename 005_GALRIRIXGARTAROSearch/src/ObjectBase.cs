/*
 * Wraps a Lucene document and its hit score as an ISearchResult, taking the result group from the
 * document's TypeField value.
 */
using Lucene.Net.Documents;

namespace GALRIRIX.GARTARO.Search
{
    public class ObjectBase : ISearchResult
    {
        private Document _document;
        private float _score;
        private SearchResultGroup _group;

        public Document Document
        {
            get { return this._document; }
            protected set { this._document = value; }
        }

        public float Score
        {
            get { return this._score; }
            protected set { this._score = value; }
        }

        public SearchResultGroup Group
        {
            get { return this._group; }
            protected set { this._group = value; }
        }

        public ObjectBase(Document document, float score)
        {
            this.Document = document;
            this.Score = score;
            // The document must carry TypeField: GetField returns null when the field is missing,
            // and this line then throws NullReferenceException.
            this.Group = SearchResultGroupConverter.StringToEnum(this.Document.GetField(LuceneBaseWorker.TypeField).StringValue());
        }
    }
}
