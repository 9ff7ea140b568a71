/*
 * Gathers diagnostic text files from a fixed list of report providers and bundles them into one
 * package. A fresh GUID names a scratch folder under the temp path, and every provider is built
 * with that same folder. The order is fixed: ApplicationMain creates the folder, runs each
 * provider's Execute so it writes its files there, then copies every top-level file into
 * diagnostic.zip in the temp path. Main then deletes the scratch folder whatever happened, so only
 * the package outlives the run.
 */
using System;
using System.Collections.Generic;
using System.Data.OleDb;
using System.Diagnostics;
using System.IO;
using System.IO.Packaging;
using Collectors;
using log4net;
using log4net.Config;
using GALRIRIX.GARTARO.Data;

/// <summary>
/// Namespace for UserInfo project
/// </summary>
namespace Admin
{
    /// <summary>
    /// Main Application for UserInfo utility
    /// </summary>
    internal class ReportExporter
    {
        /// <summary>
        /// Журнал событий
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(typeof (ReportExporter));

        /// <summary>
        /// Поставщики данных
        /// </summary>
        private static IList<ReportBase> providers =
            new List<ReportBase>();

        /// <summary>
        /// Уникальный идентификатор отчета
        /// </summary>
        private static readonly string reportId = Guid.NewGuid().ToString();

        /// <summary>
        /// Директория с отчетами
        /// </summary>
        private static readonly string reportDirectory = Path.Combine(Path.GetTempPath(), reportId);

        /// <summary>
        /// Имя файла пакета
        /// </summary>
        private static readonly string packageFileName = "diagnostic.zip";

        /// <summary>
        /// Тип связи частей пакета
        /// </summary>
        private static readonly string relationshipType = "http://schemas.microsoft.com/opc/2006/sample/document";

        /// <summary>
        /// Размер буфера копирования
        /// </summary>
        private const int BUFFER_SIZE = 4096;

        /// <summary>
        /// The application providers.
        /// </summary>
        /// <value>The application providers.</value>
        private static IList<ReportBase> Providers
        {
            // The list is filled lazily on first read, and the order of the Add calls is the order
            // in which providers run and write their files.
            get
            {
                // The Count check makes filling happen once: a later read returns the same
                // instances instead of adding a second set.
                if (providers.Count == 0)
                {
                    // Every provider gets the same reportDirectory, so all output lands in the
                    // single folder that the packing loop later lists.
                    providers.Add(new Probes.GartaroInfoReport(reportDirectory));
                    providers.Add(new Setup.WmiTestReport(reportDirectory));
                    providers.Add(new Collectors.DiskSpaceReport(reportDirectory));
                    providers.Add(new Setup.DocumentsReport(reportDirectory));
                    providers.Add(new Reporting.FileManagerSizeReport(reportDirectory));
                    providers.Add(new ManagersReport(reportDirectory));
                    providers.Add(new Reporting.LogCopyReport(reportDirectory));
                    providers.Add(new Tasks.ProcessReport(reportDirectory));
                    providers.Add(new Setup.OfficeInfoReport(reportDirectory));
                    providers.Add(new Probes.DocumentArchiveReport(reportDirectory));
                    providers.Add(new Setup.StatDbReport(reportDirectory));
                    providers.Add(new Tasks.ExtDirectoryReport(reportDirectory));
                    providers.Add(new Probes.NetStartReport(reportDirectory));
                    providers.Add(new RegistryInternationalReport(reportDirectory));
                    providers.Add(new Setup.RegistrySetupReport(reportDirectory));
                    providers.Add(new Collectors.SystemInfoReport(reportDirectory));
                    providers.Add(new Tasks.RegistrySettingsReport(reportDirectory));
                    providers.Add(new RegistryUninstallReport(reportDirectory));
                    providers.Add(new Probes.RegistryControlReport(reportDirectory));
                    providers.Add(new Reporting.SystemTableReport(reportDirectory));
                    providers.Add(new Reporting.ActionListReport(reportDirectory));
                    providers.Add(new Tasks.ActionDocumentReport(reportDirectory));
                    providers.Add(new Collectors.IeVersionReport(reportDirectory));
                }
                return providers;
            }
        }

        /// <summary>
        /// Main method
        /// </summary>
        private static void ApplicationMain()
        {
            //Загрузка конфигурации
            XmlConfigurator.Configure();
            //Создание директории
            var dinfo = Directory.CreateDirectory(reportDirectory);
            // CreateDirectory returns a DirectoryInfo for the folder even if it already exists;
            // that object is kept for the GetFiles call during packing.
            log.DebugFormat("Директория с отчетами {0}", reportDirectory);
            //Получение информации
            foreach (var provider in Providers)
            {
                // Providers run one after another. An exception that escapes Execute ends
                // ApplicationMain, so later providers and the packing step are skipped; the
                // providers here catch and log their own errors to avoid that.
                log.DebugFormat("Вызов Write класса {0}", provider.GetType().ToString());
                provider.Execute();
            }
            //Спаковка файлов
            var szOutFilename = Path.Combine(Path.GetTempPath(), packageFileName);
            // The package sits beside the scratch folder, not inside it, so GetFiles never picks
            // it up and the recursive delete in Main leaves it alone. FileMode.Create overwrites a
            // package left by an earlier run.
            log.DebugFormat("Путь до пакета {0}", szOutFilename);
            using (var output = Package.Open(szOutFilename, FileMode.Create))
            {
                // GetFiles lists only files directly in the folder; anything a provider writes
                // into a subfolder is not packed.
                foreach (var file in dinfo.GetFiles())
                {
                    log.DebugFormat("Запись в пакет файл {0}", file.Name);
                    // Each part is named after its file, e.g. StatDB.txt becomes part
                    // "/StatDB.txt", and every part is typed text/plain whatever it holds.
                    var st = output.CreatePart(new Uri("/" + file.Name, UriKind.Relative), "text/plain",
                                               CompressionOption.Maximum);
                    using (var input = new FileStream(file.FullName, FileMode.Open, FileAccess.Read))
                    {
                        CopyStream(input, st.GetStream());
                    }
                    // A package-level relationship is added for each part so readers can reach the
                    // parts through the package relationships.
                    output.CreateRelationship(st.Uri, TargetMode.Internal, relationshipType);
                }
            }
        }

        /// <summary>
        /// Метод копирования потоков
        /// </summary>
        /// <param name="from">Поток источник</param>
        /// <param name="to">Поток назнзначения</param>
        private static void CopyStream(Stream from, Stream to)
        {
            // The copy moves up to 4096 bytes per Read and writes only the len bytes actually
            // read. A 10000-byte file goes as 4096, 4096 and 1808 bytes, and the loop stops when
            // Read returns 0.
            var bytes = new byte[BUFFER_SIZE];
            int len;
            while ((len = from.Read(bytes, 0, BUFFER_SIZE)) > 0)
            {
                to.Write(bytes, 0, len);
            }
        }

        /// <summary>
        /// Main método for UserInfo Utility
        /// </summary>
        /// <param name="args">Application arguments</param>
        private static void Main(string[] args)
        {
            // The stopwatch is declared outside the try so the finally block can stop it and log
            // the elapsed time.
            Stopwatch sw = null;
            try
            {
                sw = new Stopwatch();
                sw.Start();
                ApplicationMain();
            }
            catch (Exception ex)
            {
                // Errors are logged and not rethrown, so the process ends normally even when
                // collection or packing fails.
                log.Error(ex);
            }
            finally
            {
                // reportDirectory is always a GUID path, so the delete always runs. It recursively
                // removes the provider output after packing. If the folder was never created, the
                // thrown error is caught and logged below.
                if(!string.IsNullOrEmpty(reportDirectory))
                    try
                    {
                        Directory.Delete(reportDirectory, true);
                    }
                    catch (Exception ex)
                    {
                        log.Error(ex);
                    }
                sw.Stop();
                log.DebugFormat("UserInfo Elapsed {0}", sw.Elapsed.ToString());
            }
        }
    }
}
