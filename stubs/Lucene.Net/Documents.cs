// Stand-in for Lucene.Net 2.9 (not served): Lucene.Net.Documents, handing on to Lucene.Net 4.8.
extern alias LN;
using LNDocuments = LN::Lucene.Net.Documents;

namespace Lucene.Net.Documents
{
    public sealed class Document
    {
        internal LNDocuments.Document Inner { get; private set; }

        public Document()
        {
            Inner = new LNDocuments.Document();
        }

        internal Document(LNDocuments.Document inner)
        {
            Inner = inner;
        }

        public void Add(Field field)
        {
            Inner.Add(field.Inner);
        }

        /// <summary>The stored value of the first field of that name, or null.</summary>
        public string Get(string name)
        {
            return Inner.Get(name);
        }

        public Field GetField(string name)
        {
            LN::Lucene.Net.Index.IIndexableField field = Inner.GetField(name);
            return field == null ? null : new Field(field);
        }
    }

    public sealed class Field
    {
        public enum Store { YES }

        public enum Index { ANALYZED, NOT_ANALYZED }

        private static readonly LNDocuments.FieldType analyzed = Type(true), notAnalyzed = Type(false);

        internal LN::Lucene.Net.Index.IIndexableField Inner { get; private set; }

        /// <summary>
        /// The store argument is ignored, so every field is stored and indexed. Lucene 2.9 also
        /// offers Store.NO and Index.NO, which these enums lack.
        /// </summary>
        public Field(string name, string value, Store store, Index index)
        {
            Inner = new LNDocuments.Field(name, value, index == Index.ANALYZED ? analyzed : notAnalyzed);
        }

        internal Field(LN::Lucene.Net.Index.IIndexableField inner)
        {
            Inner = inner;
        }

        public string StringValue()
        {
            return Inner.GetStringValue();
        }

        private static LNDocuments.FieldType Type(bool tokenized)
        {
            LNDocuments.FieldType type = new LNDocuments.FieldType { IsIndexed = true, IsStored = true, IsTokenized = tokenized };
            type.Freeze();
            return type;
        }
    }
}
