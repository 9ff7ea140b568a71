using System;
using System.IO;
using System.Runtime.InteropServices;
using log4net;
using log4net.Config;
using System.Text;

namespace Setup
{
    /// <summary>
    /// Провайдер, создающий файл с информацией о доступе к WMI
    /// </summary>
    public class WmiTestReport : Collectors.ReportBase
    {
        /// <summary>
        /// Журнал событий
        /// </summary>
        private readonly ILog log = LogManager.GetLogger(typeof (WmiTestReport));

        /// <summary>
        /// Создание специфичного провайдера
        /// </summary>
        /// <param name="path">Путь для записи файла</param>
        public WmiTestReport(string path) : base(path) { }

        /// <summary>
        /// Основная функция провайдера. Вызывается из управляющего кода основной программы UserInfo
        /// </summary>
        public override void Execute()
        {
            try
            {
                using (var outfile = new StreamWriter(Path.Combine(OutputDirectory, "TestWMI.txt"), false, Encoding.UTF8))
                {
                    // Binding to the WMI root\default namespace tests access; a failed bind
                    // usually throws COM exceptions, which are logged in the catch and leave
                    // TestWMI.txt empty instead of writing "Fail!".
                    outfile.WriteLine(Marshal.BindToMoniker(@"winmgmts:root\default") != null
                                          ? "Success!"
                                          : "Fail!");
                }
            }
            catch (Exception ex)
            {
                log.Error(ex);
            }
        }
    }
}
