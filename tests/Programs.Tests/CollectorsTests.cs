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
        // the managers and templates with the ones the test made (past the tables the schema doesn't hold).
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

            using (var collector = Process.Start(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UserInfo.exe")))
                collector.WaitForExit();

            using (var zip = Package.Open(package, FileMode.Open, FileAccess.Read))
            {
                Assert.Contains(documentId.ToString(), Read(zip, "/Documents.txt"));
                Assert.Contains("Диагностов", Read(zip, "/Managers.txt"));
                var stat = Read(zip, "/StatDB.txt");
                // Other tests' rows may come between the count and the report, never go.
                Assert.InRange(Counted(stat, "Manager"), managers, Count("Manager"));
                Assert.InRange(Counted(stat, "Document"), documents, Count("Document"));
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
