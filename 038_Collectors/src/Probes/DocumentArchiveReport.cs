/*
 * Exports every DocumentArchive row into DocumentArchive.txt through SqlExporter, one
 * semicolon-joined line per row, and logs any failure.
 */
using System;
using System.IO;

namespace Probes {
    public class DocumentArchiveReport : Collectors.ReportBase {
        private log4net.ILog log = log4net.LogManager.GetLogger(typeof(DocumentArchiveReport));

        public DocumentArchiveReport(string path) : base(path) { }

        public override void Execute() {
            try {
                // The file is created before the query runs, so a database error still leaves an
                // empty file behind.
                using (var writer = new StreamWriter(Path.Combine(OutputDirectory, "DocumentArchive.txt"), false, System.Text.Encoding.UTF8)) {
                    Reporting.SqlExporter.Export("select * from DocumentArchive", writer);
                }
            }
            catch (Exception e) {
                log.Error(e);
            }
        }
    }
}
