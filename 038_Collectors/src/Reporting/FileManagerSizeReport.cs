/*
 * Writes the names of the immediate subdirectories of the DatabasePaths amafm folder into
 * FileManSize.txt, one "Name: " line each.
 */
using System;
using System.IO;

namespace Reporting {
    public class FileManagerSizeReport : Collectors.ReportBase {
        private log4net.ILog log = log4net.LogManager.GetLogger(typeof(FileManagerSizeReport));

        public FileManagerSizeReport(string path) : base(path) { }

        public override void Execute() {
            try {
                using (StreamWriter writer = new StreamWriter(Path.Combine(OutputDirectory, "FileManSize.txt"),
                                                                false, System.Text.Encoding.UTF8)) {
                    Probes.DatabasePaths info = new Probes.DatabasePaths();
                    // Only one level is read and files are not listed. Only the last path segment
                    // is written, so C:\x\y becomes "Name: y".
                    string[] files = Directory.GetDirectories(info.amafm);
                    foreach (string file in files) {
                        DirectoryInfo root = new DirectoryInfo(file);
                        writer.WriteLine("Name: " + root.Name);
                    }
                }
            }
            catch (Exception e) {
                // The exception is also printed to the console before it is logged.
                Console.WriteLine(e);
                log.Error(e);
            }
        }
    }
}
