/*
 * Dumps the HKLM branch named by RootKey recursively into RegKeySetupGARTARO.txt, with bracketed
 * key headers followed by "name = value" lines, all through the writer that Execute opens.
 */
using System;
using System.IO;
using Microsoft.Win32;

namespace Setup {
    public class RegistrySetupReport : Collectors.ReportBase {
        private const string RootKey = @"SOFTWARE\Русские Информационные Технологии\Помощник Арбитражного Управляющего";
        private readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(RegistrySetupReport));

        public RegistrySetupReport(string path) : base(path) { }

        /// <summary>
        /// Depth first: after its header, a key's subkey sections come before its own values. An
        /// unreadable key or a null value throws, ends the whole dump, and is logged by Execute.
        /// </summary>
        void DumpKey(string path, StreamWriter writer) {
            writer.WriteLine(string.Format(@"[{0}\{1}]", "HKEY_LOCAL_MACHINE", path));
            string[] subkeys = Registry.LocalMachine.OpenSubKey(path).GetSubKeyNames();
            foreach (string subkey in subkeys) {
                DumpKey(path + @"\" + subkey, writer);
            }
            string[] names = Registry.LocalMachine.OpenSubKey(path).GetValueNames();
            foreach (string name in names) {
                string value = Registry.LocalMachine.OpenSubKey(path).GetValue(name).ToString();
                writer.WriteLine(String.Format("{0} = {1}", name, value));
            }
        }

        /// <summary>
        /// The file keeps any lines written before a failure, because the using block still flushes
        /// and closes the writer.
        /// </summary>
        public override void Execute() {
            try {
                using (StreamWriter writer = new StreamWriter(Path.Combine(OutputDirectory, "RegKeySetupGARTARO.txt"), false, System.Text.Encoding.UTF8)) {
                    DumpKey(RootKey, writer);
                }
            }
            catch (Exception e) {
                log.Error(e);
            }
        }
    }
}
