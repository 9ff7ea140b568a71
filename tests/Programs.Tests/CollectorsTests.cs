using System;
using System.Diagnostics;
using System.IO;
using System.IO.Packaging;
using System.Text.RegularExpressions;
using GALRIRIX.GARTARO.Data;
using Xunit;

namespace Programs.Tests
{
    public class CollectorsTests
    {
        // The program starts the collector as UserInfo.exe from its own folder and waits for it
        // (DiagnosticsSendTask); every database report of the package holds its rows, and StatDB counts
        // the managers and templates with the ones the test made (past the tables the schema doesn't hold),
        // and the files report lists the case folders of the files folder the settings hold.
        [Fact]
        public void Collector_started_as_the_program_starts_it_packs_the_database_reports()
        {
            var package = Path.Combine(Path.GetTempPath(), "diagnostic.zip");
            File.Delete(package);
            var documentId = Guid.NewGuid();
            DBCommon.OpenDatabaseConnection(false);
            DataAccess.Execute("INSERT INTO Document (document_id, name, extend) VALUES (@p0, 'Диагностика', 'word')", null, documentId);
            DataAccess.Execute("INSERT INTO Manager (manager_id, lastname) VALUES (@p0, 'Диагностов')", null, Guid.NewGuid());
            long managers = Count("Manager"), documents = Count("Document");
            var settings = GALRIRIX.GARTARO.Common.Settings.Instance;
            var files = settings.AFMRoot;
            var caseFolder = "Дело-" + documentId.ToString("N");
            settings.AFMRoot = Path.Combine(Path.GetTempPath(), "gartaro-fm-" + documentId.ToString("N"));
            Directory.CreateDirectory(Path.Combine(settings.AFMRoot, caseFolder));
            settings.Save();

            // Under Mono the collector finds %APPDATA%\EvvoTo\GARTARO\settings.config as the start script runs it.
            var start = new ProcessStartInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UserInfo.exe")) { UseShellExecute = false };
            start.EnvironmentVariables["APPDATA"] = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            start.EnvironmentVariables["MONO_IOMAP"] = "all";
            try
            {
                using (var collector = Process.Start(start))
                    collector.WaitForExit();
            }
            finally
            {
                settings.AFMRoot = files;
                settings.Save();
            }

            using (var zip = Package.Open(package, FileMode.Open, FileAccess.Read))
            {
                Assert.Contains(documentId.ToString(), Read(zip, "/Documents.txt"));
                Assert.Contains("Диагностов", Read(zip, "/Managers.txt"));
                var stat = Read(zip, "/StatDB.txt");
                // Other tests' rows may come between the count and the report, never go.
                Assert.InRange(Counted(stat, "Manager"), managers, Count("Manager"));
                Assert.InRange(Counted(stat, "Document"), documents, Count("Document"));
                Assert.Contains("Name: " + caseFolder, Read(zip, "/FileManSize.txt"));
            }
        }

        private static long Count(string table)
        {
            return Convert.ToInt64(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM " + table, null));
        }

        private static long Counted(string stat, string table)
        {
            var line = Regex.Match(stat, "^" + table + " (\\d+)\\r?$", RegexOptions.Multiline);
            Assert.True(line.Success, table + " is not counted in StatDB.txt");
            return long.Parse(line.Groups[1].Value);
        }

        private static string Read(Package zip, string name)
        {
            using (var reader = new StreamReader(zip.GetPart(new Uri(name, UriKind.Relative)).GetStream()))
                return reader.ReadToEnd();
        }
    }
}
