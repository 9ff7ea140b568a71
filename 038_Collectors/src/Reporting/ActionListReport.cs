/*
 * Exports all ActionList rows into ActionList.txt through SqlExporter, one semicolon-joined line
 * per row, and replaces any earlier file.
 */
using System;
using System.IO;

namespace Reporting {
    public class ActionListReport : Collectors.ReportBase {
        private readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(ActionListReport));

        public ActionListReport(string path) : base(path) { }

        public override void Execute() {
            try {
                using (var writer = new StreamWriter(Path.Combine(OutputDirectory, "ActionList.txt"), false, System.Text.Encoding.UTF8)) {
                    SqlExporter.Export("select * from ActionList", writer);
                }
            }
            catch (Exception e) {
                // Errors, including a failed query, are logged and not rethrown, so Execute
                // returns normally.
                log.Error(e);
            }
        }
    }
}
