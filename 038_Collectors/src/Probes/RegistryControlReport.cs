/*
 * Dumps HKLM\SYSTEM\CurrentControlSet\Control recursively into RegKeyControl.txt, with bracketed
 * key headers followed by "name = value" lines.
 */
using System;
using System.IO;
using Microsoft.Win32;

namespace Probes {
    public class RegistryControlReport : Collectors.ReportBase {
        private const string RootKey = @"SYSTEM\CurrentControlSet\Control";
        private readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(RegistryControlReport));

        public RegistryControlReport(string path) : base(path) { }

        /// <summary>
        /// The order matches the other registry dumps: header, then each subkey's full section,
        /// then this key's values after them.
        /// </summary>
        void DumpKey(string path, StreamWriter writer) {
            // The try covers the whole key. An unreadable subkey or a null value ends only that
            // key's remaining output. The empty catch drops the error without logging it, and the
            // parent's loop goes on with the next sibling.
            try {
                writer.WriteLine(string.Format(@"[{0}\{1}]", "HKEY_LOCAL_MACHINE", path));
                string[] subkeys = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(path).GetSubKeyNames();
                foreach (string subkey in subkeys) {
                    DumpKey(path + @"\" + subkey, writer);
                }
                string[] names = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(path).GetValueNames();
                foreach (string name in names) {
                    string value = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(path).GetValue(name).ToString();
                    writer.WriteLine(String.Format("{0} = {1}", name, value));
                }
            }
            catch { }
        }

        public override void Execute() {
            try {
                using (StreamWriter writer = new StreamWriter(Path.Combine(OutputDirectory, "RegKeyControl.txt"), false, System.Text.Encoding.UTF8)) {
                    DumpKey(RootKey, writer);
                }
            }
            catch (Exception e) {
                log.Error(e);
            }
        }
    }
}
