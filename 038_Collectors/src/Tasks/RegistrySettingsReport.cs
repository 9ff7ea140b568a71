/*
 * Dumps the current user's registry branch named by RootKey recursively into
 * RegKeySettingsGARTARO.txt, with bracketed key headers followed by "name = value" lines.
 */
using System;
using System.IO;
using Microsoft.Win32;

namespace Tasks {
    public class RegistrySettingsReport : Collectors.ReportBase {
        private const string RootKey = @"Software\Русские информационные технологии";
        private readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(RegistrySettingsReport));

        public RegistrySettingsReport(string path) : base(path) { }

        /// <summary>
        /// Each key writes its header, then the full sections of its subkeys, then its own values.
        /// If the root key is missing, OpenSubKey returns null and the first call throws, leaving
        /// only the header line.
        /// </summary>
        void DumpKey(string path, StreamWriter writer) {
            writer.WriteLine(string.Format(@"[{0}\{1}]", "HKEY_CURRENT_USER", path));
            string[] subkeys = Registry.CurrentUser.OpenSubKey(path).GetSubKeyNames();
            foreach (string subkey in subkeys) {
                DumpKey(path + @"\" + subkey, writer);
            }
            string[] names = Registry.CurrentUser.OpenSubKey(path).GetValueNames();
            foreach (string name in names) {
                // A null value here throws and stops the whole dump; Execute logs the exception.
                string value = Registry.CurrentUser.OpenSubKey(path).GetValue(name).ToString();
                writer.WriteLine(String.Format("{0} = {1}", name, value));
            }
        }

        public override void Execute() {
            try {
                using (StreamWriter writer = new StreamWriter(Path.Combine(OutputDirectory, "RegKeySettingsGARTARO.txt"), false, System.Text.Encoding.UTF8)) {
                    DumpKey(RootKey, writer);
                }
            }
            catch (Exception e) {
                log.Error(e);
            }
        }
    }
}
