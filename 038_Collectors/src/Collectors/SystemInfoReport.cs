using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using log4net;
using log4net.Config;

namespace Collectors
{
    /// <summary>
    /// Добавление информации посредством запуска внешней программы
    /// </summary>
    public class SystemInfoReport : ReportBase
    {
        /// <summary>
        /// Журнал событий
        /// </summary>
        private readonly ILog log = LogManager.GetLogger(typeof (SystemInfoReport));

        /// <summary>
        /// Создание специфичного провайдера
        /// </summary>
        /// <param name="path">Путь для записи сообщения</param>
        public SystemInfoReport(string path) : base(path) { }

        /// <summary>
        /// Сохранение информации о системе
        /// </summary>
        public override void Execute()
        {
            // Failures to start systeminfo.exe, for example when it is not found on the PATH, are
            // logged and the report is skipped.
            try
            {
                var systeminfo = new Process();
                systeminfo.StartInfo.FileName = @"systeminfo.exe";
                // UseShellExecute must be false for RedirectStandardOutput to be allowed.
                systeminfo.StartInfo.UseShellExecute = false;
                systeminfo.StartInfo.RedirectStandardOutput = true;
                systeminfo.Start();
                using (var outfile = new StreamWriter(Path.Combine(OutputDirectory, "SystemInfo.txt"), false, Encoding.UTF8))
                {
                    // ReadToEnd blocks until the process closes its output, so the whole report is
                    // captured before the writer is closed; the process object itself is not
                    // waited on or disposed.
                    outfile.Write(systeminfo.StandardOutput.ReadToEnd());
                }
            }
            catch (Exception ex)
            {
                log.Error(ex);
            }
        }
    }
}
