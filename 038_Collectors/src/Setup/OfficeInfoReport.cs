/*
 * Starts Word through COM automation and writes its build, install path, product code and version
 * into OfficeInfo.txt. It then quits Word and releases the COM object.
 */
using System;
using System.IO;
using Microsoft.Win32;

namespace Setup {
    public class OfficeInfoReport : Collectors.ReportBase {
        private log4net.ILog log = log4net.LogManager.GetLogger(typeof(OfficeInfoReport));

        public OfficeInfoReport(string path) : base(path) { }

        /// <summary>
        /// Reads one value from
        /// HKLM\SOFTWARE\Microsoft\Office\&lt;version&gt;\Registration\&lt;productCode&gt;. The
        /// as-cast gives null for a missing key or a non-string value such as a DWORD. A missing
        /// value gives the empty-string default.
        /// </summary>
        string GetOfficeValue(string version, string productCode, string field) {
            string trim = String.Format(@"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Office\{0}\Registration\{1}", version, productCode);
            return Registry.GetValue(trim, field, string.Empty) as string;
        }

        public override void Execute() {
            try {
                using (StreamWriter writer = new StreamWriter(Path.Combine(OutputDirectory, "OfficeInfo.txt"), false, System.Text.Encoding.UTF8)) {
                    Word.Application application = null;
                    string version = String.Empty;
                    string ProductCode = String.Empty;
                    try {
                        // If Word cannot be created, application stays null and the finally skips
                        // cleanup. The outer catch then logs the error, which leaves
                        // OfficeInfo.txt empty.
                        application = new Word.ApplicationClass();
                        version = application.Version;
                        ProductCode = application.ProductCode();
                        writer.WriteLine("Build: " + application.Build);
                        writer.WriteLine("Path: " + application.Path);
                        writer.WriteLine("ProductCode: " + ProductCode);
                        writer.WriteLine("Version: " + version);
                    }
                    finally {
                        if (application != null) {
                            try {
                                // Quit receives Missing for its three optional arguments. Any
                                // error it raises is ignored, so the COM reference is still
                                // released on the next line.
                                application.Quit(System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value);
                            }
                            catch { }
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(application);
                        }
                    }

                    if (String.IsNullOrEmpty(version) || String.IsNullOrEmpty(ProductCode)) {
                        return;
                    }
                }
            }
            catch (Exception e) {
                Console.WriteLine(e);
                log.Error(e);
            }

        }
    }
}
