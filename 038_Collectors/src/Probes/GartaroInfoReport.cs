/*
 * Writes the amadb, amafm and amapath values of a new DatabasePaths object into GARTAROInfo.txt as
 * labelled lines.
 */
using System;
using System.IO;

namespace Probes {
    public class GartaroInfoReport : Collectors.ReportBase {
        private log4net.ILog log = log4net.LogManager.GetLogger(typeof(GartaroInfoReport));

        public GartaroInfoReport(string path) : base(path) { }

        public override void Execute() {
            try {
                // If OutputDirectory names an existing file, that file is deleted first; for a
                // directory File.Exists is false and nothing is removed.
                if (File.Exists(OutputDirectory)) {
                    File.Delete(OutputDirectory);
                }
                using (var writer = new StreamWriter(Path.Combine(OutputDirectory, "GARTAROInfo.txt"), false, System.Text.Encoding.UTF8)) {
                    var info = new DatabasePaths();
                    writer.WriteLine("amadb: " + info.amadb);
                    writer.WriteLine("amafm: " + info.amafm);
                    writer.WriteLine("amapath " + info.amapath);
                }
            }
            catch (Exception e) {
                log.Error(e);
            }
        }
    }
}
