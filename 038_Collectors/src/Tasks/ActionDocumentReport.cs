/*
 * Exports every ActionDocument row into ActionDocument.txt through SqlExporter, one
 * semicolon-joined line per row, and logs any failure.
 */
using System;
using System.IO;

namespace Tasks {
    public class ActionDocumentReport : Collectors.ReportBase {
        private readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(ActionDocumentReport));

        public ActionDocumentReport(string path) : base(path) { }

        public override void Execute() {
            try {
                // The file is created before the query runs, so a failed query leaves it empty.
                using (var writer = new StreamWriter(Path.Combine(OutputDirectory, "ActionDocument.txt"), false, System.Text.Encoding.UTF8)) {
                    Reporting.SqlExporter.Export("select * from ActionDocument", writer);
                }
            }
            catch (Exception e) {
                log.Error(e);
            }
        }
    }
}
