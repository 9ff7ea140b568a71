/*
 * Reads five values from the HKLM Internet Explorer registry key and writes them into
 * IEVersion.txt.
 */
using System;
using System.IO;
using Microsoft.Win32;

namespace Collectors {
    public class IeVersionReport : ReportBase {
        private readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(IeVersionReport));

        public IeVersionReport(string path) : base(path) { }

        public override void Execute() {
            try {
                using (var writer = new StreamWriter(Path.Combine(OutputDirectory, "IEVersion.txt"), false, System.Text.Encoding.UTF8)) {
                    // Write adds no separator, so the values run together in the order Build,
                    // svcUpdateVersion, svcVersion, Version, W2kVersion. A missing value yields
                    // the empty-string default, and a missing key yields null, which Write prints
                    // as nothing.
                    writer.Write(Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\Microsoft\\Internet Explorer", "Build", string.Empty));
                    writer.Write(Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\Microsoft\\Internet Explorer", "svcUpdateVersion", string.Empty));
                    writer.Write(Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\Microsoft\\Internet Explorer", "svcVersion", string.Empty));
                    writer.Write(Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\Microsoft\\Internet Explorer", "Version", string.Empty));
                    writer.Write(Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\Microsoft\\Internet Explorer", "W2kVersion", string.Empty));
                }
            }
            catch (Exception e) {
                log.Error(e);
            }
        }
    }
}
