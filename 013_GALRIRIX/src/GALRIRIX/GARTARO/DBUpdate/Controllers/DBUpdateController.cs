/*
 * Static helpers for upgrading a GARTARO database. File operations copy the database to a
 * temporary file and to a timestamped backup folder, and later copy the updated temporary file
 * back over the original. A fixed table pairs application releases with database schema versions
 * and update script names. Connection wrappers open, update and close the shared connection held
 * in DB.g_Connection. GetVersionsToUpdate reads the current schema version and returns the table
 * entries above it, one per schema version, while GetLastDBVersion reports the version taken from
 * DB.SchemaVersion. DoUpdateDB hands DB.g_Connection to DBUpdate.RunUpdateDB, so a connection must
 * be opened first; the PostgreSQL overload of OpenDBConnection sets that field and
 * CloseDBConnection clears it.
 */
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.DBUpdate.Models;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using log4net;


namespace GALRIRIX.GARTARO.DBUpdate.Controllers
{
    /// <summary>
    /// Has no instance members: everything is static, so callers go through the type name and share
    /// one logger and one cached preview release across the whole process.
    /// </summary>
    public class DBUpdateController
    {
        /// <summary>
        /// Logger named after this class; only DoUpdateDB writes to it, recording the failure
        /// message together with the exception object.
        /// </summary>
        private static readonly log4net.ILog _log = LogManager.GetLogger(typeof(DBUpdateController));

#region Static file and dir methods

        /// <summary>
        /// Определить путь для временной базы
        /// </summary>
        /// <param name="dbPath">Путь для базы данных</param>
        /// <returns></returns>
        public static string GetTempDBPath(string dbPath) => System.IO.Path.Combine(System.IO.Directory.GetParent(dbPath).FullName, "_tempDB");

        /// <summary>
        /// Определить путь для папки "Резервные копии"
        /// </summary>
        /// <param name="gartaroDbPath"></param>
        /// <returns></returns>
        public static string GetBackupDirPath(string gartaroDbPath) => System.IO.Path.Combine(System.IO.Path.GetDirectoryName(gartaroDbPath), "Резервные копии");

        /// <summary>
        /// Определить путь для временной резервной копии старой базы данных
        /// </summary>
        /// <param name="folderPath"></param>
        /// <returns></returns>
        public static string GetTempBackupPath(string folderPath) => System.IO.Path.Combine(folderPath, "_tempDB.backup");

        /// <summary>
        /// Скопировать старую базу во временный файл
        /// </summary>
        /// <param name="gartaroDbPath"></param>
        /// <returns></returns>
        public static string CopyDBInTemp(string gartaroDbPath)
        {
            // The path helpers above all start from the database file's containing folder:
            // GetTempDBPath puts _tempDB there and GetBackupDirPath puts the backup folder there,
            // while GetTempBackupPath appends _tempDB.backup to whatever folder it is given. Any
            // failure in building the path or copying, such as a missing source file or a locked
            // target, reaches the caller as one Exception whose InnerException holds the original
            // error.
            try
            {
                // For a path like C:\data\gartaro.mdb this gives C:\data\_tempDB.
                var tempDbPath = GetTempDBPath(gartaroDbPath);
                // Overwrite is allowed, so a _tempDB left by an earlier run is replaced by a fresh
                // copy instead of making the copy fail; the source database itself is only read.
                System.IO.File.Copy(gartaroDbPath, tempDbPath, true);
                // The returned path is the one a caller later passes to ReplaceAndRemoveTemp as
                // the temporary database.
                return tempDbPath;
            }
            catch (Exception err)
            {
                // The original exception stays available as InnerException, while the new message
                // names the step that failed.
                throw new Exception("Ошибка при копировании базы во временную базу", err);
            }
        }

        /// <summary>
        /// Скопировать старую базу во временный файл бекапа
        /// </summary>
        /// <param name="gartaroDbPath"></param>
        /// <returns></returns>
        public static void CopyDBInBackup(string gartaroDbPath)
        {
            // Each successful call adds one more timestamped file to the backup folder, and
            // nothing in this class removes older ones.
            try
            {
                // The timestamp goes to the second, for example gartaro_2024-03-19_14-05-09.mdb. The
                // name always ends in .mdb, whatever the source file is called.
                var backupFilename = $"gartaro_{DateTime.Now.ToString("yyyy-MM-dd_HH-mm-ss")}.mdb";
                // The backup folder sits next to the database file, so a database in C:\data gets
                // its backups in C:\data\Резервные копии.
                var backupDirPath = GetBackupDirPath(gartaroDbPath);
                // CreateDirectory also builds any missing parent folders; the check only skips the
                // call when the folder is already there.
                if (!System.IO.Directory.Exists(backupDirPath))
                    System.IO.Directory.CreateDirectory(backupDirPath);
                // Despite its name, tempDbPath here is the backup file's full path, not the
                // temporary database from GetTempDBPath.
                var tempDbPath = System.IO.Path.Combine(backupDirPath, backupFilename);
                // No overwrite flag is passed, so if a file with the same timestamped name already
                // exists, for instance when two backups are taken within the same second,
                // File.Copy throws an IOException, which the catch below wraps.
                System.IO.File.Copy(gartaroDbPath, tempDbPath);
            }
            catch (Exception err)
            {
                // As in CopyDBInTemp, the original error is kept as InnerException and the message
                // names the backup step.
                throw new Exception("Ошибка при копировании старой базы в папку «Резервные копии»", err);
            }
        }

        /// <summary>
        /// Заменить обновленной базой старую базу и удалить временный файл
        /// </summary>
        /// <param name="tempDbPath"></param>
        /// <param name="gartaroDbPath"></param>
        public static void ReplaceAndRemoveTemp(string tempDbPath, string gartaroDbPath)
        {
            // The two steps are ordered and guarded separately: the temporary file is deleted only
            // after the copy over the original has succeeded, so a failed copy still leaves the
            // updated data in tempDbPath.
            try
            {
                // Overwrite is true because the original database file normally exists here and
                // has to be replaced in place; it keeps its path and file name.
                System.IO.File.Copy(tempDbPath, gartaroDbPath, true);
            }
            catch (Exception err)
            {
                // Throwing here skips the delete below, so the temporary file stays on disk and
                // can be copied again.
                throw new Exception("Ошибка при переносе обновленной базы на место старой", err);
            }

            // Reached only when the copy above completed without an exception.
            try
            {
                // File.Delete does nothing when the file is already absent; failures here come
                // from causes such as a locked file or missing permissions.
                System.IO.File.Delete(tempDbPath);
            }
            catch (Exception err)
            {
                // If this throws, the original database already holds the updated content; only
                // the leftover temporary file is out of place.
                throw new Exception("Ошибка при удалении временной базы", err);
            }
        }


#endregion

#region DB version methods

        private static readonly IEnumerable<VersionRelease> releaseVersions = new List<VersionRelease>()
            {
                new VersionRelease(new GARTAROVersion("2.0.0.0"), new DateTime(2009, 3, 31), new GARTAROVersion("1.72.0"), "1.71--1.72.sql"),
                new VersionRelease(new GARTAROVersion("2.0.1.0"), new DateTime(2009, 4, 13), new GARTAROVersion("1.99.0"), "1.72--1.99.sql"),
                new VersionRelease(new GARTAROVersion("2.0.2.0"), new DateTime(2009, 5, 5), new GARTAROVersion("1.100.0"), "1.99--1.100.sql"),
                new VersionRelease(new GARTAROVersion("2.0.3.0"), new DateTime(2009, 5, 21), new GARTAROVersion("2.00.0"), "1.100--2.00.sql"),
                new VersionRelease(new GARTAROVersion("2.0.4.0"), new DateTime(2009, 7, 17), new GARTAROVersion("2.01.0"), "2.00--2.01.sql"),
                new VersionRelease(new GARTAROVersion("2.0.5.0"), new DateTime(2009, 10, 1), new GARTAROVersion("2.02.0"), "2.01--2.02.sql"),

                new VersionRelease(new GARTAROVersion("2.1.0.0"), new DateTime(2010, 2, 7), new GARTAROVersion("2.03.0"), "2.02--2.03.sql"),
                new VersionRelease(new GARTAROVersion("2.1.1.0"), new DateTime(2010, 6, 7), new GARTAROVersion("2.04.0"), "2.03--2.04.sql"),
                new VersionRelease(new GARTAROVersion("2.1.2.0"), new DateTime(2010, 8, 3), new GARTAROVersion("2.05.0"), "2.04--2.05.sql"),

                new VersionRelease(new GARTAROVersion("2.2.0.0"), new DateTime(2010, 10, 11), new GARTAROVersion("2.06.0"), "2.05--2.06.sql"),
                new VersionRelease(new GARTAROVersion("2.2.1.0"), new DateTime(2010, 12, 13), new GARTAROVersion("2.07.0"), "2.06--2.07.sql"),
                new VersionRelease(new GARTAROVersion("2.2.2.0"), new DateTime(2011, 3, 10), new GARTAROVersion("2.08.0"), "2.07--2.08.sql"),
                new VersionRelease(new GARTAROVersion("2.2.11.0"), new DateTime(2011, 3, 11), new GARTAROVersion("2.09.0"), "2.08--2.09.sql"),
                new VersionRelease(new GARTAROVersion("2.2.12.0"), new DateTime(2011, 3, 17), new GARTAROVersion("2.10.0"), "2.09--2.10.sql"),
                new VersionRelease(new GARTAROVersion("2.2.13.0"), new DateTime(2011, 3, 24), new GARTAROVersion("2.11.0"), "2.10--2.11.sql"),
                new VersionRelease(new GARTAROVersion("2.2.14.0"), new DateTime(2011, 3, 31), new GARTAROVersion("2.12.0"), "2.11--2.12.sql"),
                new VersionRelease(new GARTAROVersion("2.2.15.0"), new DateTime(2011, 4, 7), new GARTAROVersion("2.13.0"), "2.12--2.13.sql"),
                new VersionRelease(new GARTAROVersion("2.2.16.0"), new DateTime(2011, 4, 14), new GARTAROVersion("2.14.0"), "2.13--2.14.sql"),
                new VersionRelease(new GARTAROVersion("2.2.17.0"), new DateTime(2011, 4, 21), new GARTAROVersion("2.15.0"), "2.14--2.15.sql"),
                new VersionRelease(new GARTAROVersion("2.2.18.0"), new DateTime(2011, 4, 28), new GARTAROVersion("2.15.0"), "2.14--2.15.sql"),

                new VersionRelease(new GARTAROVersion("2.3.0.0"), new DateTime(2011, 5, 5), new GARTAROVersion("2.15.0"), "2.14--2.15.sql"),
                new VersionRelease(new GARTAROVersion("2.3.0.1"), new DateTime(2011, 5, 12), new GARTAROVersion("2.15.0"), "2.14--2.15.sql"),
                new VersionRelease(new GARTAROVersion("2.3.11.0"), new DateTime(2011, 5, 19), new GARTAROVersion("2.16.0"), "2.15--2.16.sql"),
                new VersionRelease(new GARTAROVersion("2.3.12.0"), new DateTime(2011, 5, 26), new GARTAROVersion("2.17.0"), "2.16--2.17.sql"),

                new VersionRelease(new GARTAROVersion("2.4.0.0"), new DateTime(2011, 6, 2), new GARTAROVersion("2.18.0"), "2.17--2.18.sql"),
                new VersionRelease(new GARTAROVersion("2.4.0.1"), new DateTime(2011, 6, 9), new GARTAROVersion("2.18.0"), "2.17--2.18.sql"),
                new VersionRelease(new GARTAROVersion("2.4.0.11"), new DateTime(2011, 9, 15), new GARTAROVersion("2.19.0"), "2.18--2.19.sql"),
                new VersionRelease(new GARTAROVersion("2.4.0.12"), new DateTime(2011, 9, 22), new GARTAROVersion("2.20.0"), "2.19--2.20.sql"),
                new VersionRelease(new GARTAROVersion("2.4.1.0"), new DateTime(2011, 9, 29), new GARTAROVersion("2.21.0"), "2.20--2.21.sql"),
                new VersionRelease(new GARTAROVersion("2.4.11.0"), new DateTime(2011, 11, 14), new GARTAROVersion("2.22.0"), "2.21--2.22.sql"),
                new VersionRelease(new GARTAROVersion("2.4.12.0"), new DateTime(2011, 12, 8), new GARTAROVersion("2.23.0"), "2.22--2.23.sql"),
                new VersionRelease(new GARTAROVersion("2.4.13.0"), new DateTime(2011, 12, 15), new GARTAROVersion("2.24.0"), "2.23--2.24.sql"),
                new VersionRelease(new GARTAROVersion("2.4.14.0"), new DateTime(2011, 12, 22), new GARTAROVersion("2.25.0"), "2.24--2.25.sql"),
                new VersionRelease(new GARTAROVersion("2.4.15.0"), new DateTime(2011, 12, 22), new GARTAROVersion("2.26.0"), "2.25--2.26.sql"),

                new VersionRelease(new GARTAROVersion("2.5.0.0"), new DateTime(2012, 1, 12), new GARTAROVersion("2.26.0"), "2.25--2.26.sql"),
                new VersionRelease(new GARTAROVersion("2.5.0.1"), new DateTime(2012, 2, 13), new GARTAROVersion("2.26.0"), "2.25--2.26.sql"),
                new VersionRelease(new GARTAROVersion("2.5.0.2"), new DateTime(2012, 4, 6), new GARTAROVersion("2.26.0"), "2.25--2.26.sql"),
                new VersionRelease(new GARTAROVersion("2.5.11.0"), new DateTime(2012, 4, 9), new GARTAROVersion("2.27.0"), "2.26--2.27.sql"),
                new VersionRelease(new GARTAROVersion("2.5.12.0"), new DateTime(2012, 4, 19), new GARTAROVersion("2.28.0"), "2.27--2.28.sql"),
                new VersionRelease(new GARTAROVersion("2.5.13.0"), new DateTime(2012, 4, 26), new GARTAROVersion("2.29.0"), "2.28--2.29.sql"),
                new VersionRelease(new GARTAROVersion("2.5.14.0"), new DateTime(2012, 5, 3), new GARTAROVersion("2.29.0"), "2.28--2.29.sql"),
                new VersionRelease(new GARTAROVersion("2.5.15.0"), new DateTime(2012, 5, 10), new GARTAROVersion("2.30.0"), "2.29--2.30.sql"),
                new VersionRelease(new GARTAROVersion("2.5.16.0"), new DateTime(2012, 5, 17), new GARTAROVersion("2.31.0"), "2.30--2.31.sql"),

                new VersionRelease(new GARTAROVersion("2.6.0.0"), new DateTime(2012, 5, 24), new GARTAROVersion("2.31.0"), "2.30--2.31.sql"),
                new VersionRelease(new GARTAROVersion("2.6.0.1"), new DateTime(2012, 5, 31), new GARTAROVersion("2.31.0"), "2.30--2.31.sql"),
                new VersionRelease(new GARTAROVersion("2.6.11.0"), new DateTime(2012, 9, 20), new GARTAROVersion("2.32.0"), "2.31--2.32.sql"),
                new VersionRelease(new GARTAROVersion("2.6.12.0"), new DateTime(2012, 9, 27), new GARTAROVersion("2.32.0"), "2.31--2.32.sql"),
                new VersionRelease(new GARTAROVersion("2.6.13.0"), new DateTime(2012, 10, 4), new GARTAROVersion("2.33.0"), "2.32--2.33.sql"),
                new VersionRelease(new GARTAROVersion("2.6.14.0"), new DateTime(2012, 10, 11), new GARTAROVersion("2.33.0"), "2.32--2.33.sql"),
                new VersionRelease(new GARTAROVersion("2.6.15.0"), new DateTime(2012, 10, 18), new GARTAROVersion("2.34.0"), "2.33--2.34.sql"),
                new VersionRelease(new GARTAROVersion("2.6.16.0"), new DateTime(2012, 10, 25), new GARTAROVersion("2.35.0"), "2.34--2.35.sql"),
                new VersionRelease(new GARTAROVersion("2.6.17.0"), new DateTime(2012, 11, 1), new GARTAROVersion("2.36.0"), "2.35--2.36.sql"),
                new VersionRelease(new GARTAROVersion("2.6.18.0"), new DateTime(2012, 11, 8), new GARTAROVersion("2.37.0"), "2.36--2.37.sql"),
                new VersionRelease(new GARTAROVersion("2.6.19.0"), new DateTime(2012, 11, 15), new GARTAROVersion("2.38.0"), "2.37--2.38.sql"),
                new VersionRelease(new GARTAROVersion("2.6.20.0"), new DateTime(2012, 11, 22), new GARTAROVersion("2.39.0"), "2.38--2.39.sql"),

                new VersionRelease(new GARTAROVersion("2.7.0.0"), new DateTime(2012, 11, 30), new GARTAROVersion("2.39.0"), "2.38--2.39.sql"),
                new VersionRelease(new GARTAROVersion("2.7.0.1"), new DateTime(2012, 11, 30), new GARTAROVersion("2.39.0"), "2.38--2.39.sql"),
                new VersionRelease(new GARTAROVersion("2.7.0.2"), new DateTime(2012, 11, 30), new GARTAROVersion("2.39.0"), "2.38--2.39.sql"),
                new VersionRelease(new GARTAROVersion("2.7.0.3"), new DateTime(2012, 11, 30), new GARTAROVersion("2.39.0"), "2.38--2.39.sql"),
                new VersionRelease(new GARTAROVersion("2.7.0.11"), new DateTime(2013, 3, 21), new GARTAROVersion("2.40.0"), "2.39--2.40.sql"),
                new VersionRelease(new GARTAROVersion("2.7.0.12"), new DateTime(2013, 4, 4), new GARTAROVersion("2.41.0"), "2.40--2.41.sql"),
                new VersionRelease(new GARTAROVersion("2.7.0.13"), new DateTime(2013, 4, 18), new GARTAROVersion("2.42.0"), "2.41--2.42.sql"),
                new VersionRelease(new GARTAROVersion("2.7.1.0"), new DateTime(2013, 4, 24), new GARTAROVersion("2.42.0"), "2.41--2.42.sql"),
                new VersionRelease(new GARTAROVersion("2.7.11.0"), new DateTime(2013, 4, 24), new GARTAROVersion("2.43.0"), "2.42--2.43.sql"),
                new VersionRelease(new GARTAROVersion("2.7.12.0"), new DateTime(2013, 5, 30), new GARTAROVersion("2.44.0"), "2.43--2.44.sql"),
                new VersionRelease(new GARTAROVersion("2.8.0.0"), new DateTime(2013, 6, 4), new GARTAROVersion("2.44.0"), "2.43--2.44.sql"),
                new VersionRelease(new GARTAROVersion("2.8.0.1"), new DateTime(2013, 6, 4), new GARTAROVersion("2.44.0"), "2.43--2.44.sql"),
                new VersionRelease(new GARTAROVersion("2.8.0.2"), new DateTime(2013, 6, 4), new GARTAROVersion("2.44.0"), "2.43--2.44.sql"),
                new VersionRelease(new GARTAROVersion("2.8.0.3"), new DateTime(2013, 6, 4), new GARTAROVersion("2.44.0"), "2.43--2.44.sql"),
                new VersionRelease(new GARTAROVersion("2.8.0.4"), new DateTime(2013, 8, 1), new GARTAROVersion("2.44.1"), "2.44--2.44.1.sql"),
                new VersionRelease(new GARTAROVersion("2.8.1.0"), new DateTime(2013, 10, 15), new GARTAROVersion("2.44.2"), "2.44.1--2.44.2.sql"),
                new VersionRelease(new GARTAROVersion("2.8.0.11"), new DateTime(2013, 7, 25), new GARTAROVersion("2.45.0"), "2.44.2--2.45.sql"),
                new VersionRelease(new GARTAROVersion("2.8.12.0"), new DateTime(2013, 9, 23), new GARTAROVersion("2.46.0"), "2.45--2.46.sql"),
                new VersionRelease(new GARTAROVersion("2.8.13.0"), new DateTime(2013, 10, 1), new GARTAROVersion("2.47.0"), "2.46--2.47.sql"),
                new VersionRelease(new GARTAROVersion("2.8.14.0"), new DateTime(2013, 10, 18), new GARTAROVersion("2.48.0"), "2.47--2.48.sql"),
                new VersionRelease(new GARTAROVersion("2.8.15.0"), new DateTime(2013, 10, 28), new GARTAROVersion("2.49.0"), "2.48--2.49.sql"),

                new VersionRelease(new GARTAROVersion("3.0.0.0"), new DateTime(2013, 11, 5), new GARTAROVersion("2.49.0"), "2.48--2.49.sql"),
                new VersionRelease(new GARTAROVersion("3.0.0.1"), new DateTime(2013, 11, 5), new GARTAROVersion("2.49.1"), "2.49--2.49.1.sql"),
                new VersionRelease(new GARTAROVersion("3.0.1.0"), new DateTime(2013, 11, 18), new GARTAROVersion("2.50.0"), "2.49.1--2.50.sql"),
                new VersionRelease(new GARTAROVersion("3.0.1.1"), new DateTime(2013, 11, 18), new GARTAROVersion("2.50.0"), "2.49.1--2.50.sql"),
                new VersionRelease(new GARTAROVersion("3.0.2.0"), new DateTime(2013, 12, 9), new GARTAROVersion("2.50.0"), "2.49.1--2.50.sql"),
                new VersionRelease(new GARTAROVersion("3.0.3.0"), new DateTime(2013, 12, 23), new GARTAROVersion("2.51.0"), "2.50--2.51.sql"),
                new VersionRelease(new GARTAROVersion("3.0.4.0"), new DateTime(2014, 1, 16), new GARTAROVersion("2.51.0"), "2.50--2.51.sql"),
                new VersionRelease(new GARTAROVersion("3.0.5.0"), new DateTime(2014, 1, 31), new GARTAROVersion("2.51.0"), "2.50--2.51.sql"),
                new VersionRelease(new GARTAROVersion("3.0.6.0"), new DateTime(2014, 2, 20), new GARTAROVersion("2.51.0"), "2.50--2.51.sql"),
                new VersionRelease(new GARTAROVersion("3.0.11.0"), new DateTime(2013, 12, 9), new GARTAROVersion("2.60.0"), "2.51--2.60.sql"),
                new VersionRelease(new GARTAROVersion("3.0.12.0"), new DateTime(2014, 2, 6), new GARTAROVersion("2.60.0"), "2.51--2.60.sql"),
                new VersionRelease(new GARTAROVersion("3.0.13.0"), new DateTime(2014, 3, 7), new GARTAROVersion("2.61.0"), "2.60--2.61.sql"),

                new VersionRelease(new GARTAROVersion("3.1.0.0"), new DateTime(2014, 3, 31), new GARTAROVersion("2.61.0"), "2.60--2.61.sql"),
                new VersionRelease(new GARTAROVersion("3.1.11.0"), new DateTime(2014, 5, 31), new GARTAROVersion("2.62.0"), "2.61--2.62.sql"),
                new VersionRelease(new GARTAROVersion("3.1.12.0"), new DateTime(2014, 6, 5), new GARTAROVersion("2.62.1"), "2.62--2.62.1.sql"),
                new VersionRelease(new GARTAROVersion("3.1.13.0"), new DateTime(2014, 6, 26), new GARTAROVersion("2.62.2"), "2.62.1--2.62.2.sql"),
                new VersionRelease(new GARTAROVersion("3.2.0.0"), new DateTime(2014, 7, 22), new GARTAROVersion("2.62.2"), "2.62.1--2.62.2.sql"),
                new VersionRelease(new GARTAROVersion("3.2.0.0"), new DateTime(2014, 7, 31), new GARTAROVersion("2.63"), "2.62.2--2.63.sql"),
                new VersionRelease(new GARTAROVersion("3.3.0.1"), new DateTime(2014, 10, 21), new GARTAROVersion("2.63"), "2.62.2--2.63.sql"),
                new VersionRelease(new GARTAROVersion("3.3.0.2"), new DateTime(2014, 10, 21), new GARTAROVersion("2.63"), "2.62.2--2.63.sql"),
                new VersionRelease(new GARTAROVersion("3.4.0.0"), new DateTime(2014, 12, 11), new GARTAROVersion("2.64"), "2.63--2.64.sql"),
                new VersionRelease(new GARTAROVersion("3.4.0.1"), new DateTime(2014, 12, 25), new GARTAROVersion("2.65.0"), "2.64--2.65.sql"),

                new VersionRelease(new GARTAROVersion("3.5.0.0"), new DateTime(2015, 3, 12), new GARTAROVersion("2.66.0"), "2.65--2.66.sql"),
                new VersionRelease(new GARTAROVersion("3.5.0.1"), new DateTime(2015, 3, 27), new GARTAROVersion("2.67.0"), "2.66--2.67.sql"),
                new VersionRelease(new GARTAROVersion("3.6.0.0"), new DateTime(2015, 6, 4), new GARTAROVersion("2.68.0"), "2.67--2.68.sql"),
                new VersionRelease(new GARTAROVersion("3.7.0.0"), new DateTime(2015, 10, 2), new GARTAROVersion("2.69.0"), "2.68--2.69.sql"),
                new VersionRelease(new GARTAROVersion("3.7.0.2"), new DateTime(2015, 10, 10), new GARTAROVersion("2.70.0"), "2.69--2.70.sql"),
                new VersionRelease(new GARTAROVersion("3.8.0.0"), new DateTime(2015, 12, 14), new GARTAROVersion("2.71.0"), "2.70--2.71.sql"),
                new VersionRelease(new GARTAROVersion("3.8.0.1"), new DateTime(2015, 12, 28), new GARTAROVersion("2.72.0"), "2.71--2.72.sql"),

                new VersionRelease(new GARTAROVersion("3.9.0.0"), new DateTime(2016, 6, 1), new GARTAROVersion("2.73.1"), "2.72--2.73.1.sql"),
                new VersionRelease(new GARTAROVersion("3.9.0.0"), new DateTime(2016, 6, 1), new GARTAROVersion("2.73.2"), "2.73.1--2.73.2.sql"),
                new VersionRelease(new GARTAROVersion("3.9.0.1"), new DateTime(2016, 6, 17), new GARTAROVersion("2.74"), "2.73.2--2.74.sql"),
                new VersionRelease(new GARTAROVersion("3.9.0.2"), new DateTime(2016, 7, 5), new GARTAROVersion("2.74.1"), "2.74--2.74.1.sql"),
                new VersionRelease(new GARTAROVersion("3.9.0.3"), new DateTime(2016, 8, 4), new GARTAROVersion("2.74.2"), "2.74.1--2.74.2.sql"),
                new VersionRelease(new GARTAROVersion("3.9.1.0"), new DateTime(2016, 7, 5), new GARTAROVersion("2.75"), "2.74.2--2.75.sql"),
                new VersionRelease(new GARTAROVersion("3.9.1.0"), new DateTime(2016, 7, 5), new GARTAROVersion("2.75.1"), "2.75--2.75.1.sql"),
                new VersionRelease(new GARTAROVersion("3.9.1.1"), new DateTime(2016, 7, 5), new GARTAROVersion("2.75.1"), "2.75--2.75.1.sql"),
                new VersionRelease(new GARTAROVersion("3.9.1.2"), new DateTime(2016, 7, 5), new GARTAROVersion("2.75.1"), "2.75--2.75.1.sql"),
                new VersionRelease(new GARTAROVersion("3.9.1.3"), new DateTime(2016, 7, 5), new GARTAROVersion("2.75.1"), "2.75--2.75.1.sql"),
                new VersionRelease(new GARTAROVersion("3.9.2.0"), new DateTime(2016, 12, 19), new GARTAROVersion("2.76"), "2.75.1--2.76.sql"),
                new VersionRelease(new GARTAROVersion("3.9.2.1"), new DateTime(2016, 12, 19), new GARTAROVersion("2.76.1"), "2.76--2.76.1.sql"),
                new VersionRelease(new GARTAROVersion("3.9.2.2"), new DateTime(2017, 3, 22), new GARTAROVersion("2.76.1"), "2.76--2.76.1.sql"),
                new VersionRelease(new GARTAROVersion("3.9.3.0"), new DateTime(2017, 3, 29), new GARTAROVersion("2.76.2"), "2.76.1--2.76.2.sql"),
                new VersionRelease(new GARTAROVersion("3.9.3.0"), new DateTime(2017, 3, 29), new GARTAROVersion("2.76.3"), "2.76.2--2.76.3.sql"),
                new VersionRelease(new GARTAROVersion("3.9.3.1"), new DateTime(2017, 4, 21), new GARTAROVersion("2.77"), "2.76.3--2.77.sql"),
                new VersionRelease(new GARTAROVersion("3.9.4.0"), new DateTime(2017, 6, 29), new GARTAROVersion("3.94"), "2.77--3.94.sql"),
                new VersionRelease(new GARTAROVersion("3.9.4.1"), new DateTime(2017, 7, 17), new GARTAROVersion("3.94.1"), "3.94--3.94.1.sql"),
                new VersionRelease(new GARTAROVersion("3.9.4.2"), new DateTime(2017, 7, 21), new GARTAROVersion("3.94.1"), "3.94--3.94.1.sql"),
                new VersionRelease(new GARTAROVersion("3.9.5.0"), new DateTime(2017, 9, 19), new GARTAROVersion("3.95"), "3.94.1--3.95.sql"),
                new VersionRelease(new GARTAROVersion("3.9.5.0"), new DateTime(2017, 9, 19), new GARTAROVersion("3.95.0"), "3.95--3.95.0.sql"),
                new VersionRelease(new GARTAROVersion("3.9.5.1"), new DateTime(2017, 10, 2), new GARTAROVersion("3.95.1"), "3.95.0--3.95.1.sql"),
                new VersionRelease(new GARTAROVersion("3.9.6.0"), new DateTime(2017, 12, 18), new GARTAROVersion("3.96"), "3.95.1--3.96.sql"),
                new VersionRelease(new GARTAROVersion("3.9.6.1"), new DateTime(2017, 12, 20), new GARTAROVersion("3.96.1"), "3.96--3.96.1.sql"),
                new VersionRelease(new GARTAROVersion("3.9.6.2"), new DateTime(2017, 12, 29), new GARTAROVersion("3.96.2"), "3.96.1--3.96.2.sql"),
                new VersionRelease(new GARTAROVersion("3.9.6.3"), new DateTime(2018, 2, 13), new GARTAROVersion("3.96.3"), "3.96.2--3.96.3.sql"),
                new VersionRelease(new GARTAROVersion("3.9.7.0"), new DateTime(2018, 2, 13), new GARTAROVersion("3.97.0"), "3.96.3--3.97.0.sql"),
                new VersionRelease(new GARTAROVersion("3.9.7.1"), new DateTime(2018, 2, 13), new GARTAROVersion("3.97.1"), "3.97.0--3.97.1.sql"),
                new VersionRelease(new GARTAROVersion("3.9.7.2"), new DateTime(2018, 4, 17), new GARTAROVersion("3.97.2"), "3.97.1--3.97.2.sql"),
                new VersionRelease(new GARTAROVersion("3.9.8.0"), new DateTime(2018, 6, 25), new GARTAROVersion("3.98.0"), "3.97.2--3.98.0.sql"),
                new VersionRelease(new GARTAROVersion("3.9.8.1"), new DateTime(2018, 6, 27), new GARTAROVersion("3.98.1"), "3.98.0--3.98.1.sql"),
                new VersionRelease(new GARTAROVersion("3.9.8.2"), new DateTime(2018, 6, 27), new GARTAROVersion("3.98.2"), "3.98.1--3.98.2.sql"),
                new VersionRelease(new GARTAROVersion("3.9.9.0"), new DateTime(2018, 9, 18), new GARTAROVersion("3.99.0"), "3.98.2--3.99.0.sql"),
                new VersionRelease(new GARTAROVersion("3.9.9.0"), new DateTime(2018, 9, 18), new GARTAROVersion("3.99.1"), "3.99.0--3.99.1.sql"),
                new VersionRelease(new GARTAROVersion("3.9.9.1"), new DateTime(2018, 9, 18), new GARTAROVersion("3.99.2"), "3.99.1--3.99.2.sql"),
                new VersionRelease(new GARTAROVersion("3.9.9.2"), new DateTime(2018, 10, 10), new GARTAROVersion("3.99.3"), "3.99.2--3.99.3.sql"),
                new VersionRelease(new GARTAROVersion("3.9.9.3"), new DateTime(2018, 10, 26), new GARTAROVersion("3.99.4"), "3.99.3--3.99.4.sql"),
                new VersionRelease(new GARTAROVersion("3.10.0.0"), new DateTime(2018, 12, 18), new GARTAROVersion("3.100"), "3.99.4--3.100.sql"),
                new VersionRelease(new GARTAROVersion("3.10.0.1"), new DateTime(2018, 12, 28), new GARTAROVersion("3.100.1"), "3.100--3.100.1.sql"),
                new VersionRelease(new GARTAROVersion("3.10.0.2"), new DateTime(2019, 2, 22), new GARTAROVersion("3.100.2"), "3.100.1--3.100.2.sql"),

                new VersionRelease(new GARTAROVersion("3.11.0.0"), new DateTime(2019, 3, 19), new GARTAROVersion("3.110"), "3.100.2--3.110.sql"),
                new VersionRelease(new GARTAROVersion("3.11.0.1"), new DateTime(2019, 3, 21), new GARTAROVersion("3.110.1"), "3.110--3.110.1.sql"),
                new VersionRelease(new GARTAROVersion("3.11.0.2"), new DateTime(2019, 4, 22), new GARTAROVersion("3.110.2"), "3.110.1--3.110.2.sql"),
                new VersionRelease(new GARTAROVersion("3.12.0.0"), new DateTime(2019, 6, 17), new GARTAROVersion("3.120"), "3.110.2--3.120.sql"),
                new VersionRelease(new GARTAROVersion("3.12.0.1"), new DateTime(2019, 7, 8), new GARTAROVersion("3.120.1"), "3.120--3.120.1.sql"),
                new VersionRelease(new GARTAROVersion("3.13.0.0"), new DateTime(2019, 9, 17), new GARTAROVersion("3.130"), "3.120.1--3.130.sql"),
                new VersionRelease(new GARTAROVersion("3.13.0.1"), new DateTime(2019, 9, 20), new GARTAROVersion("3.130.1"), "3.130--3.130.1.sql"),
                new VersionRelease(new GARTAROVersion("3.13.0.2"), new DateTime(2019, 10, 11), new GARTAROVersion("3.130.2"), "3.130.1--3.130.2.sql"),
                new VersionRelease(new GARTAROVersion("3.13.0.3"), new DateTime(2019, 10, 25), new GARTAROVersion("3.130.3"), "3.130.2--3.130.3.sql"),
                new VersionRelease(new GARTAROVersion("3.14.0.0"), new DateTime(2019, 12, 17), new GARTAROVersion("3.140"), "3.130.3--3.140.sql"),
                new VersionRelease(new GARTAROVersion("3.14.0.0"), new DateTime(2019, 12, 17), new GARTAROVersion("3.140.0"), "3.140--3.140.0.sql"),
                new VersionRelease(new GARTAROVersion("3.14.0.1"), new DateTime(2020, 1, 15), new GARTAROVersion("3.140.1"), "3.140.0--3.140.1.sql"),
                new VersionRelease(new GARTAROVersion("3.15.0.0"), new DateTime(2020, 3, 17), new GARTAROVersion("3.150"), "3.140.1--3.150.sql"),
                new VersionRelease(new GARTAROVersion("3.15.0.0"), new DateTime(2020, 3, 17), new GARTAROVersion("3.150.0"), "3.150--3.150.0.sql"),
                new VersionRelease(new GARTAROVersion("3.15.0.1"), new DateTime(2020, 4, 17), new GARTAROVersion("3.150.1"), "3.150.0--3.150.1.sql"),
                new VersionRelease(new GARTAROVersion("3.16.0.0"), new DateTime(2020, 6, 16), new GARTAROVersion("3.160"), "3.150.1--3.160.sql"),
                new VersionRelease(new GARTAROVersion("3.16.0.0"), new DateTime(2020, 6, 16), new GARTAROVersion("3.160.0"), "3.160--3.160.0.sql"),
                new VersionRelease(new GARTAROVersion("3.17.0.0"), new DateTime(2020, 9, 15), new GARTAROVersion("3.170"), "3.160.0--3.170.sql"),
                new VersionRelease(new GARTAROVersion("3.17.0.1"), new DateTime(2020, 9, 17), new GARTAROVersion("3.170.1"), "3.170--3.170.1.sql"),
                new VersionRelease(new GARTAROVersion("3.17.0.2"), new DateTime(2020, 9, 28), new GARTAROVersion("3.170.2"), "3.170.1--3.170.2.sql"),
                new VersionRelease(new GARTAROVersion("3.18.0.0"), new DateTime(2020, 12, 15), new GARTAROVersion("3.180"), "3.170.2--3.180.sql"),
                new VersionRelease(new GARTAROVersion("3.18.0.1"), new DateTime(2020, 12, 24), new GARTAROVersion("3.180.1"), "3.180--3.180.1.sql"),
                new VersionRelease(new GARTAROVersion("3.19.0.0"), new DateTime(2021, 3, 16), new GARTAROVersion("3.190"), "3.180.1--3.190.sql"),
                new VersionRelease(new GARTAROVersion("3.19.0.1"), new DateTime(2021, 3, 26), new GARTAROVersion("3.190.1"), "3.190--3.190.1.sql"),
                new VersionRelease(new GARTAROVersion("3.20.0.0"), new DateTime(2021, 6, 16), new GARTAROVersion("3.200"), "3.190.1--3.200.sql"),
                new VersionRelease(new GARTAROVersion("3.20.0.1"), new DateTime(2021, 6, 29), new GARTAROVersion("3.200.1"), "3.200--3.200.1.sql"),
                new VersionRelease(new GARTAROVersion("3.21.0.0"), new DateTime(2021, 9, 14), new GARTAROVersion("3.210"), "3.200.1--3.210.sql"),
                new VersionRelease(new GARTAROVersion("3.21.0.0"), new DateTime(2021, 9, 14), new GARTAROVersion("3.210.0"), "3.210--3.210.0.sql"),
                new VersionRelease(new GARTAROVersion("3.21.0.1"), new DateTime(2021, 9, 14), new GARTAROVersion("3.210.0"), "3.210--3.210.0.sql"),
                new VersionRelease(new GARTAROVersion("3.21.0.2"), new DateTime(2021, 9, 20), new GARTAROVersion("3.210.0"), "3.210--3.210.0.sql"),
                new VersionRelease(new GARTAROVersion("3.21.0.3"), new DateTime(2021, 9, 27), new GARTAROVersion("3.210.3"), "3.210.0--3.210.3.sql"),
                new VersionRelease(new GARTAROVersion("3.21.0.4"), new DateTime(2021, 11, 15), new GARTAROVersion("3.210.4"), "3.210.3--3.210.4.sql"),
                new VersionRelease(new GARTAROVersion("3.22.0.0"), new DateTime(2021, 12, 15), new GARTAROVersion("3.220"), "3.210.4--3.220.sql"),
                new VersionRelease(new GARTAROVersion("3.22.0.1"), new DateTime(2021, 12, 23), new GARTAROVersion("3.220.1"), "3.220--3.220.1.sql"),
                new VersionRelease(new GARTAROVersion("3.22.0.2"), new DateTime(2022, 1, 25), new GARTAROVersion("3.220.2"), "3.220.1--3.220.2.sql"),
                new VersionRelease(new GARTAROVersion("3.23.0.0"), new DateTime(2022, 3, 16), new GARTAROVersion("3.230"), "3.220.2--3.230.sql"),
                new VersionRelease(new GARTAROVersion("3.23.0.1"), new DateTime(2022, 3, 28), new GARTAROVersion("3.230.1"), "3.230--3.230.1.sql"),
                new VersionRelease(new GARTAROVersion("3.24.0.0"), new DateTime(2022, 6, 15), new GARTAROVersion("3.240"), "3.230.1--3.240.sql"),
                new VersionRelease(new GARTAROVersion("3.25.0.0"), new DateTime(2022, 9, 13), new GARTAROVersion("3.250"), "3.240--3.250.sql"),
                new VersionRelease(new GARTAROVersion("3.25.0.1"), new DateTime(2022, 9, 21), new GARTAROVersion("3.250.1"), "3.250--3.250.1.sql"),
                new VersionRelease(new GARTAROVersion("3.26.0.0"), new DateTime(2022, 12, 13), new GARTAROVersion("3.260"), "3.250.1--3.260.sql"),
                new VersionRelease(new GARTAROVersion("3.26.0.1"), new DateTime(2022, 12, 29), new GARTAROVersion("3.260.1"), "3.260--3.260.1.sql"),
                new VersionRelease(new GARTAROVersion("3.27.0.0"), new DateTime(2023, 3, 14), new GARTAROVersion("3.270"), "3.260.1--3.270.sql"),
                new VersionRelease(new GARTAROVersion("3.27.0.1"), new DateTime(2023, 3, 22), new GARTAROVersion("3.270.1"), "3.270--3.270.1.sql"),
                new VersionRelease(new GARTAROVersion("3.27.0.2"), new DateTime(2023, 4, 21), new GARTAROVersion("3.270.2"), "3.270.1--3.270.2.sql"),
                new VersionRelease(new GARTAROVersion("3.28.0.0"), new DateTime(2023, 6, 14), new GARTAROVersion("3.280"), "3.270.2--3.280.sql"),
                new VersionRelease(new GARTAROVersion("3.28.0.1"), new DateTime(2023, 7, 13), new GARTAROVersion("3.280.1"), "3.280--3.280.1.sql"),
                new VersionRelease(new GARTAROVersion("3.29.0.0"), new DateTime(2023, 9, 12), new GARTAROVersion("3.290"), "3.280.1--3.290.sql"),
                new VersionRelease(new GARTAROVersion("3.29.0.1"), new DateTime(2023, 9, 18), new GARTAROVersion("3.290.1"), "3.290--3.290.1.sql"),
                new VersionRelease(new GARTAROVersion("3.30.0.0"), new DateTime(2023, 12, 13), new GARTAROVersion("3.300"), "3.290.1--3.300.sql"),
                new VersionRelease(new GARTAROVersion("3.30.0.1"), new DateTime(2023, 12, 19), new GARTAROVersion("3.300.1"), "3.300--3.300.1.sql"),

                new VersionRelease(new GARTAROVersion("4.1.0"), new DateTime(2024, 3, 19), new GARTAROVersion("4.1.0"), "3.300.1--4.1.0.sql"),

                new VersionRelease(new GARTAROVersion("4.1.0.1"), new DateTime(2024, 3, 26), new GARTAROVersion("4.100.1"), "4.100--4.100.1.sql"),
                new VersionRelease(new GARTAROVersion("4.1.0.2"), new DateTime(2024, 4, 1), new GARTAROVersion("4.100.2"), "4.100.1--4.100.2.sql"),
                new VersionRelease(new GARTAROVersion("4.1.0.3"), new DateTime(2024, 4, 3), new GARTAROVersion("4.100.3"), "4.100.2--4.100.3.sql"),
                new VersionRelease(new GARTAROVersion("4.1.0.4"), new DateTime(2024, 5, 13), new GARTAROVersion("4.100.4"), "4.100.3--4.100.4.sql"),

                new VersionRelease(new GARTAROVersion("4.2.0.0"), new DateTime(2024, 6, 18), new GARTAROVersion("4.200"), "4.100.4--4.200.sql"),
                new VersionRelease(new GARTAROVersion("4.2.0.1"), new DateTime(2024, 6, 25), new GARTAROVersion("4.200.1"), "4.200--4.200.1.sql"),
                new VersionRelease(new GARTAROVersion("4.2.0.2"), new DateTime(2024, 6, 26), new GARTAROVersion("4.200.2"), "4.200.1--4.200.2.sql"),

                new VersionRelease(new GARTAROVersion("4.3.0.0"), new DateTime(2024, 9, 10), new GARTAROVersion("4.300"), "4.200.2--4.300.sql"),
                new VersionRelease(new GARTAROVersion("4.3.0.1"), new DateTime(2024, 9, 24), new GARTAROVersion("4.300.1"), "4.300--4.300.1.sql"),

                new VersionRelease(new GARTAROVersion("4.4.0.0"), new DateTime(2024, 12, 10), new GARTAROVersion("4.400"), "4.300.1--4.400.sql"),
                new VersionRelease(new GARTAROVersion("4.4.0.1"), new DateTime(2024, 12, 18), new GARTAROVersion("4.400.1"), "4.400--4.400.1.sql"),

                new VersionRelease(new GARTAROVersion("5.0.0.0"), new DateTime(2025, 1, 21), new GARTAROVersion("5.000"), "4.400.1--5.000.sql"),

                new VersionRelease(new GARTAROVersion("5.1.0.0"), new DateTime(2025, 4, 8), new GARTAROVersion("5.100"), "5.000--5.100.sql"),
                new VersionRelease(new GARTAROVersion("5.1.0.1"), new DateTime(2025, 4, 21), new GARTAROVersion("5.100.1"), "5.100--5.100.1.sql"),
                new VersionRelease(new GARTAROVersion("5.1.0.2"), new DateTime(2025, 4, 25), new GARTAROVersion("5.100.2"), "5.100.1--5.100.2.sql"),

                new VersionRelease(new GARTAROVersion("5.2.0.0"), new DateTime(2025, 7, 8), new GARTAROVersion("5.200"), "5.100.2--5.200.sql"),
                new VersionRelease(new GARTAROVersion("5.2.0.1"), new DateTime(2025, 7, 10), new GARTAROVersion("5.200.1"), "5.200--5.200.1.sql"),
                new VersionRelease(new GARTAROVersion("5.2.0.2"), new DateTime(2025, 8, 26), new GARTAROVersion("5.200.2"), "5.200.1--5.200.2.sql"),

                new VersionRelease(new GARTAROVersion("5.3.0.0"), new DateTime(2025, 10, 7), new GARTAROVersion("5.300"), "5.200.2--5.300.sql"),

                new VersionRelease(new GARTAROVersion("6.1.0.0"), new DateTime(2026, 1, 20), new GARTAROVersion("6.100"), "5.300--6.100.sql"),
                new VersionRelease(new GARTAROVersion("6.1.0.1"), new DateTime(2026, 1, 29), new GARTAROVersion("6.100.1"), "6.100--6.100.1.sql"),
                new VersionRelease(new GARTAROVersion("6.1.0.2"), new DateTime(2026, 2, 10), new GARTAROVersion("6.100.2"), "6.100.1--6.100.2.sql"),

                new VersionRelease(new GARTAROVersion("6.2.0.0"), new DateTime(2026, 4, 14), new GARTAROVersion("6.200"), "6.100.2--6.200.sql"),
                new VersionRelease(new GARTAROVersion("6.2.0.1"), new DateTime(2026, 4, 14), new GARTAROVersion("6.200.1"), "6.200--6.200.1.sql"),

                new VersionRelease(new GARTAROVersion("6.3.0.0"), new DateTime(2026, 7, 7), new GARTAROVersion("6.300"), "6.200.1--6.300.sql"),
                new VersionRelease(new GARTAROVersion("6.3.0.1"), new DateTime(2026, 7, 27), new GARTAROVersion("6.300.1"), "6.300--6.300.1.sql"),
                new VersionRelease(new GARTAROVersion("6.3.0.2"), new DateTime(2026, 8, 13), new GARTAROVersion("6.300.2"), "6.300.1--6.300.2.sql"),
                new VersionRelease(new GARTAROVersion("6.3.0.3"), new DateTime(2026, 9, 10), new GARTAROVersion("6.300.3"), "6.300.2--6.300.3.sql"),

                new VersionRelease(new GARTAROVersion("6.4.0.0"), new DateTime(2026, 10, 6), new GARTAROVersion("6.400"), "6.400.sql"),
                new VersionRelease(new GARTAROVersion("6.4.0.1"), new DateTime(2026, 10, 28), new GARTAROVersion("6.400.1"), "6.400.1.sql"),
                new VersionRelease(new GARTAROVersion("6.4.0.2"), new DateTime(2026, 10, 29), new GARTAROVersion("6.400.2"), "6.400.2.sql"),
                new VersionRelease(new GARTAROVersion("6.4.0.3"), new DateTime(2026, 11, 25), new GARTAROVersion("6.400.3"), "6.400.3.sql"),
            };

        /// <summary>
        /// Получить последовательность всех версий
        /// </summary>
        public static IEnumerable<VersionRelease> GetReleaseVersions => releaseVersions;

        /// <summary>
        /// Cache for GetPreviewVersionRelease: null until the first read, then reused for the life
        /// of the process, because the release table it is computed from never changes.
        /// </summary>
        private static VersionRelease previewVersionRelease = null;

        /// <summary>
        /// Получить версию релиза для доступных обновлений. 
        /// Нет ни одной версии сборки из релиза АПП и версиия БД не совпадает с начальной версией
        /// </summary>
        static VersionRelease GetPreviewVersionRelease
        {
            // Reads the table through GetReleaseVersions, which hands out the static list itself
            // as an IEnumerable; GetPreviewVersionApp and GetPreviewVersionDB return the
            // application and schema System.Version of the entry chosen here.
            get
            {
                if (previewVersionRelease == null)
                    previewVersionRelease = GetReleaseVersions
                        .Where(release => release.APPVersion.Version.Build <= 0 && release.APPVersion.Version.Revision <= 0)
                        .OrderByDescending(release => release.APPVersion.Version)
                        .ThenByDescending(release => release.DBVersion.Version)
                        .Skip(1)
                        .First();
                // The cached entry is returned as is; its fields are read by the two public
                // getters below rather than by callers directly.
                return previewVersionRelease;
            }
        }

        /// <summary>
        /// Получить версию АПП доступную для обновления
        /// </summary>
        /// <returns></returns>
        public static Version GetPreviewVersionApp() => GetPreviewVersionRelease.APPVersion.Version;

        /// <summary>
        /// Получить версию БД доступную для обновления
        /// </summary>
        /// <returns></returns>
        public static Version GetPreviewVersionDB() => GetPreviewVersionRelease.DBVersion.Version;

        /// <summary>
        /// Получить все версии обновлений до актуальной версии
        /// </summary>
        public static IEnumerable<VersionRelease> GetVersionsToUpdate(System.Data.IDbConnection conn=null)
        {
            var version = GetDBVersion(conn);
            // Получаем Список версий, которые нужно обновить (последние сборки)
            return GetReleaseVersions
                .GroupBy(release => release.DBVersion.Version)
                .Select(group => group.First())
                .Where(release => release.DBVersion.Version > version.Version);
        }

        /// <summary>
        /// Получить текущую версию базы
        /// </summary>
        public static GARTAROVersion GetDBVersion(System.Data.IDbConnection conn=null) => new GARTAROVersion(GARTARO.Data.BO.SystemBO.GetSystemTableValue("VERSION",conn));

        /// <summary>
        /// Получить последнюю версию базы
        /// </summary>
        /// <returns>Версия базы, до которой нужно обновиться</returns>
        public static GARTAROVersion GetLastDBVersion() => new GARTAROVersion(DB.SchemaVersion.ToString());

        #endregion

#region PG methods

        /// <summary>
        /// Получить информацию о подключении к базе PG
        /// </summary>
        /// <param name="pgServer"></param>
        /// <param name="pgPort"></param>
        /// <param name="pgDatabase"></param>
        /// <param name="pgUser"></param>
        /// <param name="pgPass"></param>
        /// <param name="pgSSL">Использовать ли SSL</param>
        /// <returns></returns>
        public static PostgreSQLSetting GetPgInfo(string pgServer, string pgPort, string pgDatabase, string pgUser, string pgPass, bool pgSSL = false)
        {
            // TryParse leaves port at 0 when pgPort is null, empty or not an integer, so its
            // boolean result is not needed: "5432" gives 5432, "abc" gives 0, and "-1" parses but
            // fails the port <= 0 test below.
            int.TryParse(pgPort, out int port);
            // Every field except SSL is required: a null or empty server, database, user or
            // password, or a port that is not a positive integer, makes the method return null
            // instead of a settings object. Only emptiness is tested, so a value made of spaces
            // passes.
            if (string.IsNullOrEmpty(pgServer) || string.IsNullOrEmpty(pgPort) || port <= 0 || string.IsNullOrEmpty(pgDatabase) || string.IsNullOrEmpty(pgUser) || string.IsNullOrEmpty(pgPass))
                return null;
            // The settings object receives the parsed integer port, not the original string.
            return new PostgreSQLSetting(pgServer, port, pgDatabase, pgUser, pgPass, pgSSL);
        }


        /// <summary>
        /// Выполнить обновление базы до последней версии
        /// </summary>
        /// <param name="bgw">Фоновый процесс обновления БД</param>
        public static void DoUpdateDB(BackgroundWorker bgw = null)
        {
            // Works on the shared DB.g_Connection, so a connection must already be open, for
            // example through OpenDBConnection; bgw is passed through to RunUpdateDB unchanged,
            // with null as the default.
            try
            {
                // Together with the finally block, this brackets the run on the console; the
                // closing message prints whether the update succeeded or failed.
                Console.WriteLine("Началось обновление базы.");
                // All schema changes happen inside RunUpdateDB; this method only adds reporting
                // around that call.
                DBUpdate.RunUpdateDB(DB.g_Connection, bgw);
            }
            catch (Exception err)
            {
                // Only the exception's Message follows the line break here; the full exception is
                // written on the next lines.
                var message = $"Ошибка при обновлении базы до актуальной версии:\n{err.Message}";
                // The console gets both this short message and, next, the complete exception text.
                Console.WriteLine(message);
                // Printing the exception object writes its ToString, which includes the type,
                // message, inner exceptions and stack trace.
                Console.WriteLine(err);
                // Passing the exception to log4net records its type and stack trace next to the
                // message in the log.
                _log.Error(message, err);
                // Rethrowing after reporting means callers still see the failure and have to
                // handle it themselves.
                throw err;
            }
            finally
            {
                // Runs on success and also when the catch rethrows, before the exception reaches
                // the caller.
                Console.WriteLine("Обновление базы завершилось.");
            }
        }

#endregion


#region Oper DB methods

        /// <summary>
        /// Подключиться к базе данных MS Access
        /// </summary>
        /// <param name="gartaroDbPath">Путь до базы</param>
        public static void OpenDBConnection(string gartaroDbPath)
        {
            // DB.OpenMSAccessDataBaseConnection reports failure by returning false; that result
            // becomes an Exception here, so callers of either overload learn of a failed open
            // through an exception.
            if (!DB.OpenMSAccessDataBaseConnection(gartaroDbPath, true, true))
                throw new Exception("Не удалось подключиться к базе данных MS Access");
        }

        /// <summary>
        /// Подключиться к базе данных PostregSql
        /// </summary>
        /// <param name="pgInfo">Модель с конфигурацией подключения PostgreSQL</param>
        /// <param name="isAlertError">Запускать ли предупреждение об ошибке</param>
        public static void OpenDBConnection(PostgreSQLSetting pgInfo, bool isAlertError = false)
        {
            // pgInfo must not be null; GetPgInfo returns null for incomplete settings. A failed
            // open throws the provider's exception.
            DB.g_Connection = DB.GetPostgresqlConnection(pgInfo.Server, pgInfo.Port, pgInfo.Database, pgInfo.Username, pgInfo.Password, pgInfo.SSL);
            // DB.g_Connection is replaced before the open, so if the open throws, the field
            // already refers to the new, unopened connection rather than any earlier one. A
            // successful open leaves it ready for DoUpdateDB.
            DB.OpenDbConnection(DB.g_Connection);
        }


        /// <summary>
        /// Отключиться от базы данных
        /// </summary>
        public static void CloseDBConnection()
        {
            // DB.CloseDatabaseConnection receives no connection argument; it is called before the
            // field is cleared on the next line.
            DB.CloseDatabaseConnection();
            // Clearing the field afterwards means code that checks DB.g_Connection finds no
            // connection until the next OpenDBConnection call assigns a fresh one.
            DB.g_Connection = null;
        }


#endregion


    }
}
