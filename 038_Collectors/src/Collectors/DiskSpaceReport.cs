/*
 * Queries WMI for logical disks with DriveType 3, meaning local disks, and writes each disk's
 * name, volume label, file system, size and free space into DiskSpace.txt as labelled lines.
 */
using System;
using System.IO;
using System.Management;

namespace Collectors {
    public class DiskSpaceReport : ReportBase {
        private log4net.ILog log = log4net.LogManager.GetLogger(typeof(DiskSpaceReport));

        public DiskSpaceReport(string path) : base(path) { }

        public override void Execute() {
            try {
                using (var writer = new StreamWriter(Path.Combine(OutputDirectory, "DiskSpace.txt"), false, System.Text.Encoding.UTF8)) {
                    var searcher = new ManagementObjectSearcher("select FreeSpace, FileSystem, Size, Name, VolumeName, VolumeSerialNumber from Win32_LogicalDisk where DriveType = 3");
                    foreach (ManagementObject disk in searcher.Get()) {
                        // A line is written only when WMI returns that property, so a disk without
                        // a label has no Volume line. Size and FreeSpace are raw byte counts, and
                        // no blank line separates one disk from the next.
                        if (disk["Name"] != null) writer.WriteLine("Name Disk: " + disk["Name"]);
                        if (disk["VolumeName"] != null) writer.WriteLine("Volume: " + disk["VolumeName"]);
                        if (disk["FileSystem"] != null) writer.WriteLine("FileSystem: " + disk["FileSystem"]);
                        if (disk["Size"] != null) writer.WriteLine("Size: " + disk["Size"]);
                        if (disk["FreeSpace"] != null) writer.WriteLine("FreeSpace: " + disk["FreeSpace"]);
                    }
                }
            }
            catch (Exception e) {
                log.Error(e);
            }
        }
    }
}
