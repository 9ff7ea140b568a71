using System.IO;
using System.IO.Packaging;
using System.Linq;
using Xunit;

namespace Programs.Tests
{
    public class CollectorsTests
    {
        [Fact]
        public void Collector_packs_its_reports_into_the_diagnostic_zip()
        {
            var package = Path.Combine(Path.GetTempPath(), "diagnostic.zip");
            File.Delete(package);

            typeof(Collectors.ReportBase).Assembly.EntryPoint.Invoke(null, new object[] { new string[0] });

            using (var zip = Package.Open(package, FileMode.Open, FileAccess.Read))
                Assert.Contains("/GARTAROInfo.txt", zip.GetParts().Select(p => p.Uri.ToString()));
        }
    }
}
