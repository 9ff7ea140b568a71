using System;
using System.IO;
using log4net;
using log4net.Config;
using System.Text;

namespace Reporting
{
    /// <summary>
    /// Провайдер, сохраняющий информацию системной таблицы
    /// </summary>
    public class SystemTableReport : Collectors.ReportBase
    {
        /// <summary>
        /// Журнал событий
        /// </summary>
        private readonly ILog log = LogManager.GetLogger(typeof (SystemTableReport));

        /// <summary>
        /// Создание специфичного провайдера
        /// </summary>
        /// <param name="path">Путь для записи файла</param>
        public SystemTableReport(string path)
            : base(path)
        {
        }

        /// <summary>
        /// Сохранение информации о системе
        /// </summary>
        public override void Execute()
        {
            try
            {
                // The file is created before the export, so a failing query still leaves an empty
                // or partial SystemTable.txt.
                using (var outfile = new StreamWriter(Path.Combine(OutputDirectory, "SystemTable.txt"), false, Encoding.UTF8))
                    SqlExporter.Export("select * from SystemTable", outfile);
            }
            catch (Exception ex)
            {
                log.Error(ex);
            }
        }
    }
}
