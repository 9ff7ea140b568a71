/*
 * Deletes the index entries of removed rows: Process expects an ObjectDeleteParams argument and,
 * for each Guid in Rows, asks the base worker to delete the document with that id under the one
 * shared Type.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace GALRIRIX.GARTARO.Search {
    public class LuceneDeleteWorker : LuceneBaseWorker {
        public LuceneDeleteWorker(string dirIndex) : base(dirIndex) {
        }

        protected override void Process(DoWorkEventArgs e) {
            var param = e.Argument as ObjectDeleteParams;
            // Any other argument, or none, ends the work without doing anything.
            if (param == null) {
                return;
            }

            foreach (var row in param.Rows) {
                Del(row, param.Type);
            }
        }

        private void Del(Guid id, string type) {
            // The "N" format writes the Guid as 32 hex digits with no hyphens or braces.
            DeleteDocument(id.ToString("N"), type);
        }

        public class ObjectDeleteParams{
            public ObjectDeleteParams(string type, List<Guid> rows) {
                Type = type;
                Rows = rows;
            }
            public string Type { get; private set; }
            public List<Guid> Rows { get; private set; }
        }
    }
}
