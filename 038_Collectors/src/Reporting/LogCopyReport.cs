/*
 * Copies log files into the output directory and records each copied name in CopyLogs.txt. First
 * every file in APPDATA's EvvoTo\GARTARO folder is copied with an "_APPDATA_" prefix, and CopyTail
 * cuts gartaro.log down to its last 1 MiB. Then the .txt and .log files in the DatabasePaths
 * amapath folder are copied with an "_INSTALLROOT_" prefix.
 */
using System;
using System.IO;

namespace Reporting {
    public class LogCopyReport : Collectors.ReportBase {
        private log4net.ILog log = log4net.LogManager.GetLogger(typeof(LogCopyReport));

        public LogCopyReport(string path) : base(path) { }

        private void CopyTail(string file, string prefix) {
            var name = Path.GetFileName(file);
            var trim = Path.Combine(OutputDirectory, prefix + name);
            // FileShare.ReadWrite lets the log be read while another process still has it open for
            // writing.
            var stream = new FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
            // 1048576 bytes is 1 MiB. A 3,000,000-byte file is read from offset 1,951,424, so its
            // last 1,048,576 bytes go into the copy.
            if (stream.Length < 1048576) {
                File.Copy(file, trim);
            } else {
                using (var reader = new System.IO.StreamReader(stream, System.Text.Encoding.Default))
                using (var writer = new System.IO.StreamWriter(File.Create(trim), System.Text.Encoding.Default)) {
                    // The seek happens before any read, so the reader has buffered nothing yet and
                    // starts at the new position.
                    reader.BaseStream.Seek(stream.Length - 1048576, SeekOrigin.Begin);
                    writer.WriteLine(reader.ReadToEnd());
                }
            }
        }

        public override void Execute() {
            try {
                using (var writer = new StreamWriter(Path.Combine(OutputDirectory, "CopyLogs.txt"), false, System.Text.Encoding.UTF8)) {
                    var root = AppDomain.CurrentDomain.BaseDirectory;
                    var trim = Path.Combine(Environment.GetEnvironmentVariable("APPDATA"), "EvvoTo\\GARTARO");
                    var files = Directory.GetFiles(trim);

                    foreach (var file in files) {
                        var name = Path.GetFileName(file);
                        // The name is logged before the copy, so after a failure the last line
                        // shows the file that was being copied.
                        writer.WriteLine("copy " + name);

                        // The comparison is case-sensitive, so only a file named exactly
                        // "gartaro.log" is trimmed; every other file is copied whole and
                        // overwrites an earlier copy.
                        if (string.Compare(Path.GetFileName(file), "gartaro.log") == 0) {
                            CopyTail(file, "_APPDATA_");
                        } else {
                            File.Copy(file, Path.Combine(OutputDirectory, "_APPDATA_" + name), true);
                        }
                    }

                    Probes.DatabasePaths info = new Probes.DatabasePaths();
                    root = info.amapath;
                    files = Directory.GetFiles(root);

                    foreach (var file in files) {
                        // Extensions are lowercased, so ".TXT" and ".Log" also match; files with
                        // other extensions are skipped.
                        string ext = Path.GetExtension(file).ToLower();
                        switch (ext) {
                            case ".txt":
                            case ".log":
                                var name = Path.GetFileName(file);
                                writer.WriteLine("copy " + name);
                                File.Copy(file, Path.Combine(OutputDirectory, "_INSTALLROOT_" + name), true);
                                break;
                        }

                    }
                }
            }
            catch (Exception e) {
                log.Error(e);
            }
        }
    }
}
