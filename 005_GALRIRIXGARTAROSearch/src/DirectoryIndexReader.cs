/*
 * Wraps a Lucene IndexReader opened over a directory and exposes its document count and its
 * documents by number. On Dispose it commits pending changes when opened writable, then closes the
 * reader.
 */
using System;
using Lucene.Net.Index;
using Lucene.Net.Store;
using Lucene.Net.Search;
using Lucene.Net.Analysis;
using Lucene.Net.Analysis.Standard;
using Morpher;
using Lucene.Net.Documents;
using System.IO;
using log4net;

namespace GALRIRIX.GARTARO.Search
{
    internal class DirectoryIndexReader : IDisposable
    {
        private readonly bool _readOnly;

        public IndexReader IndexReader { get; private set; }

        public DirectoryIndexReader(Lucene.Net.Store.Directory dir, bool readOnly)
        {
            this._readOnly = readOnly;
            // The read-only flag goes to IndexReader.Open and later decides in Dispose whether
            // Commit runs before Close.
            this.IndexReader = IndexReader.Open(dir, _readOnly);
        }

        public decimal MaxDoc
        {
            get
            {
                return this.IndexReader.MaxDoc();
            }
        }

        public Document GetDocument(int i)
        {
            return this.IndexReader.Document(i);
        }

        public void Dispose()
        {
            // The null check together with the reset to null makes a second Dispose do nothing.
            if (this.IndexReader != null)
            {
                if (!_readOnly)
                    this.IndexReader.Commit();
                this.IndexReader.Close();
                this.IndexReader = null;
                GC.Collect();
            }
        }
    }
}
