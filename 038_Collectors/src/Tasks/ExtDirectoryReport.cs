/*
 * Lists every directory and file path under the EvvoTo folders in both Program Files locations
 * into ExtDir.txt, walking each tree recursively.
 */
using System;
using System.IO;

namespace Tasks {
    public class ExtDirectoryReport : Collectors.ReportBase {
        private readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(ExtDirectoryReport));

        public ExtDirectoryReport(string path) : base(path) { }

        /// <summary>
        /// Depth first: each subdirectory's path is written and then fully expanded before the next
        /// one, and a folder's own files come after all of its subdirectories.
        /// </summary>
        private void ListDirectory(string path, TextWriter writer) {
            var directories = Directory.GetDirectories(path);
            foreach (var directory in directories) {
                writer.WriteLine(directory);
                ListDirectory(directory, writer);
            }
            var files = Directory.GetFiles(path);
            foreach (var file in files) {
                writer.WriteLine(file);
            }
        }

        public override void Execute() {
            try {
                using (var writer = new StreamWriter(Path.Combine(OutputDirectory, "ExtDir.txt"), false, System.Text.Encoding.UTF8)) {
                    string trim = @"C:\Program Files (x86)\EvvoTo\";
                    // Each location is checked separately, so when both exist the x86 tree is
                    // listed first; any access error aborts the rest of the listing.
                    if (Directory.Exists(trim)) {
                        ListDirectory(trim, writer);
                    }
                    trim = @"C:\Program Files\EvvoTo\";
                    if (Directory.Exists(trim)) {
                        ListDirectory(trim, writer);
                    }
                }

            }
            catch (Exception e) {
                log.Error(e);
            }
        }
    }
}
