/*
 * Runs the "net start" command, which lists the started services, and saves its console output
 * unchanged to NetStart.txt.
 */
using System;
using System.Diagnostics;
using System.IO;

namespace Probes {
    public class NetStartReport : Collectors.ReportBase {
        private readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(NetStartReport));

        public NetStartReport(string path) : base(path) { }

        public override void Execute() {
            try {
                var process = new Process();
                process.StartInfo.FileName = "net";
                process.StartInfo.Arguments = "start";
                // Shell execution must be off for standard output to be redirected; otherwise
                // Start throws.
                process.StartInfo.UseShellExecute = false;
                process.StartInfo.RedirectStandardOutput = true;
                process.Start();

                using (var writer = new StreamWriter(Path.Combine(OutputDirectory, "NetStart.txt"), false, System.Text.Encoding.UTF8)) {
                    // ReadToEnd blocks until the command closes its output, so the file is written
                    // only after the command finishes.
                    writer.Write(process.StandardOutput.ReadToEnd());
                }
            }
            catch (Exception e) {
                log.Error(e);
            }
        }
    }
}
