// Stand-in for Lucene.Net 2.9 (not served): Lucene.Net.Index, handing on to Lucene.Net 4.8.
extern alias LN;
using System;
using System.Collections.Generic;
using Lucene.Net.Analysis;
using Lucene.Net.Documents;
using Lucene.Net.Search;
using Lucene.Net.Store;
using LNIndex = LN::Lucene.Net.Index;

namespace Lucene.Net.Index
{
    public sealed class Term
    {
        internal LNIndex.Term Inner { get; private set; }

        public Term(string field, string text)
        {
            Inner = new LNIndex.Term(field, text);
        }
    }

    /// <summary>
    /// A 2.9 reader. One opened writable takes deletions by term; they reach the index at Commit
    /// or Close, through a 4.8 writer (4.8 readers delete nothing themselves).
    /// </summary>
    public class IndexReader : IDisposable
    {
        private readonly Directory directory;
        private readonly bool readOnly;
        private readonly List<LNIndex.Term> deletions = new List<LNIndex.Term>();

        internal LNIndex.DirectoryReader Inner { get; private set; }

        private IndexReader(Directory directory, bool readOnly)
        {
            this.directory = directory;
            this.readOnly = readOnly;
            Inner = LNIndex.DirectoryReader.Open(directory.Inner);
        }

        public static IndexReader Open(Directory directory, bool readOnly)
        {
            return new IndexReader(directory, readOnly);
        }

        public int MaxDoc()
        {
            return Inner.MaxDoc;
        }

        public Document Document(int n)
        {
            return new Document(Inner.Document(n));
        }

        public void DeleteDocuments(Term term)
        {
            if (readOnly)
                throw new NotSupportedException("This IndexReader cannot make any changes to the index (it was opened with readOnly = true)");
            deletions.Add(term.Inner);
        }

        public void Commit()
        {
            if (deletions.Count == 0) return;
            LNIndex.IndexWriterConfig config = new LNIndex.IndexWriterConfig(Util.Version.LUCENE_29.Inner, new LN::Lucene.Net.Analysis.Core.KeywordAnalyzer())
            {
                OpenMode = LNIndex.OpenMode.APPEND
            };
            using (LNIndex.IndexWriter writer = new LNIndex.IndexWriter(directory.Inner, config))
            {
                writer.DeleteDocuments(deletions.ToArray());
                writer.Commit();
            }
            deletions.Clear();
        }

        public void Close()
        {
            if (Inner == null) return;
            if (!readOnly) Commit();
            Inner.Dispose();
            Inner = null;
        }

        public void Dispose()
        {
            Close();
        }
    }

    public class IndexWriter
    {
        /// <summary>How many terms of one field are indexed; LIMITED is 10000, as in 2.9.</summary>
        public sealed class MaxFieldLength
        {
            public static readonly MaxFieldLength LIMITED = new MaxFieldLength(10000);

            internal int Limit { get; private set; }

            private MaxFieldLength(int limit)
            {
                Limit = limit;
            }
        }

        private readonly LNIndex.IndexWriter inner;

        /// <summary>create: true makes a new, empty index at once (over an old one); false appends to the existing index.</summary>
        public IndexWriter(Directory directory, Analyzer analyzer, bool create, MaxFieldLength maxFieldLength)
        {
            LN::Lucene.Net.Analysis.Analyzer limited = new LN::Lucene.Net.Analysis.Miscellaneous.LimitTokenCountAnalyzer(analyzer.Inner, maxFieldLength.Limit);
            LNIndex.IndexWriterConfig config = new LNIndex.IndexWriterConfig(Util.Version.LUCENE_29.Inner, limited)
            {
                OpenMode = create ? LNIndex.OpenMode.CREATE : LNIndex.OpenMode.APPEND
            };
            inner = new LNIndex.IndexWriter(directory.Inner, config);
            // A 2.9 writer with create writes the empty index straight away, so readers opened
            // before its first commit find one.
            if (create) inner.Commit();
        }

        public static bool IsLocked(Directory directory)
        {
            // 4.8 makes the folder while it looks for the lock; 2.9 left a missing folder missing,
            // and callers decide from its absence to create the index.
            FSDirectory fs = directory as FSDirectory;
            if (fs != null && !System.IO.Directory.Exists(fs.Path.FullName)) return false;
            return LNIndex.IndexWriter.IsLocked(directory.Inner);
        }

        public void AddDocument(Document doc)
        {
            inner.AddDocument(doc.Inner);
        }

        public void DeleteDocuments(Term term)
        {
            inner.DeleteDocuments(term.Inner);
        }

        public void DeleteDocuments(Query query)
        {
            inner.DeleteDocuments(query.Inner);
        }

        /// <summary>Merges the index down to one segment.</summary>
        public void Optimize()
        {
            inner.ForceMerge(1);
        }

        public void Commit()
        {
            inner.Commit();
        }

        public void Close()
        {
            inner.Dispose();
        }
    }
}
