/*
 * Writes the Caption of every process that WMI's Win32_process class reports into Process.txt, one
 * per line.
 */
using System;
using System.IO;
using System.Management;

namespace Tasks {
    public class ProcessReport : Collectors.ReportBase {
        private log4net.ILog log = log4net.LogManager.GetLogger(typeof(ProcessReport));

        public ProcessReport(string path) : base(path) { }

        public override void Execute() {
            try {
                using (var writer = new StreamWriter(Path.Combine(OutputDirectory, "Process.txt"), false, System.Text.Encoding.UTF8)) {
                    var search = new ManagementObjectSearcher("select * from Win32_process");
                    foreach (ManagementObject item in search.Get()) {
                        // Processes without a Caption are skipped; a name repeats once for each
                        // running instance.
                        if (item["Caption"] != null) writer.WriteLine(item["Caption"]);
                    }
                }

            }
            catch (Exception e) {
                log.Error(e);
            }
        }
    }
}
