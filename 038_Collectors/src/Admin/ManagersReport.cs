/*
 * Exports the last, first and middle names from the Manager table into Managers.txt through
 * SqlExporter, one semicolon-joined line per row.
 */
using System;
using System.IO;

namespace Admin {
    public class ManagersReport : Collectors.ReportBase {
        private log4net.ILog log = log4net.LogManager.GetLogger(typeof(ManagersReport));

        public ManagersReport(string path) : base(path) { }

        public override void Execute() {
            try {
                // Append is false, so each run replaces the earlier file; a database error is
                // logged below rather than rethrown.
                using (StreamWriter writer = new StreamWriter(Path.Combine(OutputDirectory, "Managers.txt"), false, System.Text.Encoding.UTF8)) {
                    Reporting.SqlExporter.Export("select lastname, firstname, middlename from Manager", writer);
                }
            }
            catch (Exception e) {
                log.Error(e);
            }
        }
    }
}
