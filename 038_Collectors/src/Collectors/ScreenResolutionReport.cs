/*
 * Walks the video hardware-profile registry key two levels deep. It counts the entries that are
 * attached to the desktop and prints each entry's default resolution into ScreenRes.txt.
 */
using System;
using System.IO;
using System.Management;
using Microsoft.Win32;

namespace Collectors {
    public class ScreenResolutionReport : ReportBase {
        private readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(ScreenResolutionReport));

        public ScreenResolutionReport(string path) : base(path) { }

        public override void Execute() {
            try {
                using (var writer = new StreamWriter(Path.Combine(OutputDirectory, "ScreenRes.txt"), false, System.Text.Encoding.UTF8)) {

                    var regkey = @"SYSTEM\CurrentControlSet\Hardware Profiles\UnitedVideo\CONTROL\VIDEO";
                    // This is the running total of entries whose Attach.ToDesktop value parses to
                    // 1. It is also printed as the monitor number, so each number reflects only
                    // the attached entries seen so far.
                    int count = 0;

                    var key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(regkey);

                    if (key != null) {
                        foreach (string subname in key.GetSubKeyNames()) {
                            using (var subkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(regkey + "\\" + subname)) {
                                if (subkey != null) {
                                    foreach (string sname in subkey.GetSubKeyNames()) {
                                        int res = 0;
                                        // The value must exist and parse as an integer; anything
                                        // else leaves res at 0 and the entry uncounted.
                                        if (subkey.OpenSubKey(sname).GetValue("Attach.ToDesktop") != null && Int32.TryParse(subkey.OpenSubKey(sname).GetValue("Attach.ToDesktop").ToString(), out res)) {
                                            if (res == 1) count++;
                                        }

                                        var x = subkey.OpenSubKey(sname).GetValue("DefaultSettings.XResolution");
                                        var y = subkey.OpenSubKey(sname).GetValue("DefaultSettings.YResolution");

                                        // An entry is printed whenever its X resolution is
                                        // non-empty, attached or not, and a null Y prints as
                                        // nothing. Write adds no line breaks: an attached 1024x768
                                        // followed by an unattached 1280x1024 gives "Monitor:
                                        // 11024x768Monitor: 11280x1024".
                                        if (x != null && x.ToString() != string.Empty) {
                                            writer.Write("Monitor: " + count);
                                            writer.Write(x + "x" + y);
                                        }
                                    }
                                }
                            }
                        }
                    }

                    // This line is written even when the root key is missing, which gives "0
                    // Active monitor/s found".
                    writer.Write(count + " Active monitor/s found");

                }
            }
            catch (Exception e) {
                log.Error(e);
            }
        }
    }
}
