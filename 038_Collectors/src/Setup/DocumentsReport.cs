/*
 * Exports every Document row into Documents.txt through SqlExporter, one semicolon-joined line per
 * row, and replaces any earlier file.
 */
using System;
using System.IO;

namespace Setup {
    public class DocumentsReport : Collectors.ReportBase {
        private log4net.ILog log = log4net.LogManager.GetLogger(typeof(DocumentsReport));

        public DocumentsReport(string path) : base(path) { }

        public override void Execute() {
            try {
                using (StreamWriter writer = new StreamWriter(System.IO.Path.Combine(OutputDirectory, "Documents.txt"), false, System.Text.Encoding.UTF8)) {
                    Reporting.SqlExporter.Export("select * from Document", writer);
                }
            }
            catch (Exception e) {
                // Query and file errors end up here and are only logged.
                log.Error(e);
            }
        }
    }
}
