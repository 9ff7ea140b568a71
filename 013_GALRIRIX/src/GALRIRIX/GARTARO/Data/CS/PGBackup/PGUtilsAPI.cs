using System;
using System.Diagnostics;
using System.IO;

namespace GALRIRIX.GARTARO.Data.CS.PGBackup
{
    /// <summary>
    /// The PostgreSQL tools the backup runs: pg_dump writes the database to a file (custom format),
    /// pg_restore reads such a file back into the database, each from the tools' folder.
    /// </summary>
    public class PGUtilsAPI
    {
        /// <summary>Raised with the path of the tool's log once it is written.</summary>
        public event EventHandler<string> LogFileCreated;

        public void Backup(string filePath, string server, string port, string database, string user, string password, string utilsFolder, string logPath = null)
        {
            Run(Tool(utilsFolder, "pg_dump"), $"-h \"{server}\" -p {port} -U \"{user}\" -F c -f \"{filePath}\" \"{database}\"", password, logPath);
        }

        /// <summary>Replaces the database's objects by those of the backup file.</summary>
        public void Restore(string filePath, string server, string port, string database, string user, string password, string utilsFolder, string logPath = null)
        {
            Run(Tool(utilsFolder, "pg_restore"), $"-h \"{server}\" -p {port} -U \"{user}\" -d \"{database}\" --clean --if-exists --no-owner \"{filePath}\"", password, logPath);
        }

        /// <summary>The tool in the folder (with ".exe" on Windows).</summary>
        public static string Tool(string utilsFolder, string name)
        {
            return Path.Combine(utilsFolder ?? string.Empty, Environment.OSVersion.Platform == PlatformID.Win32NT ? name + ".exe" : name);
        }

        private void Run(string tool, string arguments, string password, string logPath)
        {
            if (!File.Exists(tool))
                throw new FileNotFoundException("Утилита PostgreSQL не найдена", tool);
            var info = new ProcessStartInfo(tool, arguments) { UseShellExecute = false, RedirectStandardError = true, CreateNoWindow = true };
            info.EnvironmentVariables["PGPASSWORD"] = password;
            string errors;
            int exitCode;
            using (var process = Process.Start(info))
            {
                errors = process.StandardError.ReadToEnd();
                process.WaitForExit();
                exitCode = process.ExitCode;
            }
            if (!string.IsNullOrEmpty(logPath))
            {
                File.WriteAllText(logPath, errors);
                LogFileCreated?.Invoke(this, logPath);
            }
            if (exitCode != 0)
                throw new InvalidOperationException($"{Path.GetFileName(tool)}: {errors}");
        }
    }

    /// <summary>What the program does around the PostgreSQL tools.</summary>
    public static class PgUtilsWorker
    {
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(PgUtilsWorker));

        public static void OnLogFileCreated(object sender, string logPath)
        {
            log.InfoFormat("Журнал утилиты PostgreSQL: {0}", logPath);
        }
    }
}
