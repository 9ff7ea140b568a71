/*
 * Empties the file at OutputDirectory itself rather than a file inside it.
 */
using System;
using System.IO;

namespace Tasks {
    public class TruncateReport : Collectors.ReportBase {
        private log4net.ILog log = log4net.LogManager.GetLogger(typeof(TruncateReport));

        public TruncateReport(string path) : base(path) { }

        public override void Execute() {
            try {
                // The StreamWriter constructor creates the file or truncates it to zero length;
                // nothing is written before it is closed.
                using (StreamWriter writer = new StreamWriter(OutputDirectory)) { }
            }
            catch (Exception e) {
                log.Error(e);
            }
        }
    }
}
