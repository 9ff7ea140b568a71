/*
 * Copies a set of named subfolders from one root to another, recursing into nested folders and
 * never overwriting an existing file. For each folder name, the public Copy combines the name with
 * both roots and passes the pair to the recursive private Copy. That method creates a missing
 * target folder, lets CopyFolder copy the files of each level, and reports success or absence
 * through the shared Logger; exception details also go to log4net. A file already present at the
 * target is compared by MD5 hash: identical content is skipped, and different content is copied
 * beside it under a randomized name. IdenticalDirectories is a separate static check that compares
 * two trees by names only.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Security.Cryptography;
using log4net;

namespace GALRIRIX.SyncData
{
    /// <summary>
    /// предоставляет средства для обмена файлами между папками
    /// </summary>
    public class FileSync
    {
        /// <summary>
        /// Shared log4net logger that receives full exception details, while the Logger instance
        /// gets only the short user-facing message.
        /// </summary>
        protected static readonly ILog _log = LogManager.GetLogger(typeof(FileSync));

        private readonly string from;
        private readonly string to;
        /// <summary>
        /// Names of subfolders relative to both roots; each is copied independently.
        /// </summary>
        private readonly string[] folders;
        private readonly Logger _logger;

        public FileSync(string from, string to, string[] folders, Logger logger)
        {
            this.from = from;
            this.to = to;
            this.folders = folders;
            this._logger = logger;
        }

        /// <summary>
        /// Копировать файлы.
        /// </summary>
        public void Copy()
        {
            foreach (string folder in folders)
            {
                // The try wraps one folder, so an exception is logged and the loop moves on to the
                // next name.
                try
                {
                    string from_folder = Path.Combine(from, folder);
                    string to_folder = Path.Combine(to, folder);
                    
                    bool flag = Copy(from_folder, to_folder);

                    // False covers a missing source folder, a target folder that could not be
                    // created, and source and target paths that are equal; all three are reported
                    // as not found.
                    if (flag)
                        _logger.WriteLine(string.Format(" - скопирована"
                            + " директория: {0}", folder));
                    else
                        _logger.WriteLine(string.Format(" - не найдена директория: {0}.", folder));
                }
                catch (Exception ex)
                {
                    string message = string.Format(" - ошибка при копировании директории '{0}'", folder);
                    _log.Error(message, ex);

                    _logger.WriteLine(message);
                }
            }
        }

        private bool Copy(string from, string to)
        {
            // Equal paths would copy a folder onto itself, so the call stops here with false.
            if (from == to) { return false; }

            if (!Directory.Exists(from)) { return false; }

            // CreateFolder logs its own failure; false then skips this folder and all of its
            // subfolders.
            if (!Directory.Exists(to) && !CreateFolder(to)) { return false; }

            // Files of this level are copied before descending, into a target folder that exists
            // by now.
            CopyFolder(from, to);

            foreach (string from_ch in Directory.GetDirectories(from))
            {
                // The child target path is formed by swapping the source root for the target root,
                // e.g. C:\a\x with from C:\a and to D:\b gives D:\b\x.
                string to_ch = from_ch.Replace(from, to);
                // The recursive result is not checked, so this level still returns true when a
                // subfolder is skipped.
                Copy(from_ch, to_ch);
            }

            return true;
        }

        private void CopyFolder(string from, string to)
        {
            var a_from_files = Directory.GetFiles(from);
            // The target listing is taken once before copying, so files written by this loop are
            // not in it.
            var a_to_files = Directory.GetFiles(to);

            foreach (string from_file in a_from_files)
            {
                string fileTo = from_file.Replace(from, to);

                // An existing target file is never overwritten: it is either skipped or kept
                // beside the new copy.
                if (a_to_files.Any(s => s == fileTo))
                {
                    bool b = MatchFile(from_file, fileTo);
                    if (!b)
                    {
                        // Differing content is stored as name_random.ext beside the existing file,
                        // e.g. data.xml becomes data_<random>.xml, with the random part from
                        // Path.GetRandomFileName.
                        string new_file_name = string.Format(
                            "{0}_{1}{2}",
                            Path.GetFileNameWithoutExtension(fileTo),
                            Path.GetRandomFileName(),
                            Path.GetExtension(fileTo));

                        string fileToNew = string.Format("{0}\\{1}",
                            Path.GetDirectoryName(fileTo), new_file_name);

                        CopyFile(from_file, fileToNew);
                    }
                }
                else
                {
                    string fileToNew = from_file.Replace(from, to);

                    CopyFile(from_file, fileToNew);
                }

            }
        }


        private void CopyFile(string fileFrom, string fileTo)
        {
            try
            {
                // File.Copy without the overwrite flag throws if the target exists; that and any
                // other failure is logged, and the remaining files are still copied.
                File.Copy(fileFrom, fileTo);
            }
            catch (Exception e)
            {
                _log.Error(e);
                _logger.WriteLine(string.Format(" - не удалось скопировать файл \"{0}\". Ошибка: {1}",
                    Path.GetFileName(fileFrom), e.Message));
            }
        }

        private bool CreateFolder(string directory)
        {
            try
            {
                Directory.CreateDirectory(directory);
            }
            catch (Exception e)
            {
                _log.Error(e);
                // Only the last backslash-separated segment of the path is shown in the message.
                _logger.WriteLine(string.Format(" - не удалось создать папку \"{0}\". Ошибка: {1}",
                    directory.Split('\\').LastOrDefault(), e.Message));
                return false;
            }

            return true;
        }

        /// <summary>
        /// Сравнивает хеш файлов
        /// </summary>
        private static bool MatchFile(string fileFrom, string fileTo)
        {
            // A file that cannot be opened hashes to an empty string, so two unreadable files
            // compare as equal and no copy is made.
            return GetMD5HashFromFile(fileFrom) == GetMD5HashFromFile(fileTo);
        }

        /// <summary>
        /// Возвращает хеш файла
        /// </summary>
        private static string GetMD5HashFromFile(string fileName)
        {
            try
            {
                // The file is opened for reading only and shared with other readers and writers; a
                // file that still cannot be opened falls back to the empty hash.
                using (FileStream file = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                {
                    MD5 md5 = new MD5CryptoServiceProvider();
                    byte[] retVal = md5.ComputeHash(file);

                    // BitConverter yields uppercase hex pairs joined by hyphens; only string
                    // equality of these results is used.
                    return BitConverter.ToString(retVal);
                }
            }
            catch
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Рекурсивное сравнение содержимого папок
        /// <para>на данноый момент сравниваются файлы и папки по их именам</para>
        /// </summary>
        public static bool IdenticalDirectories(string pathA, string pathB)
        {
            DirectoryInfo dir_a = new DirectoryInfo(pathA);
            DirectoryInfo dir_b = new DirectoryInfo(pathB);

            // Root names are compared too, so identical contents under differently named roots
            // count as different.
            if (dir_a.Name != dir_b.Name)
            {
                return false;
            }

            //файлы в корне папок
            //проверка вложенных файлов
            List<string> list_cildren_a = dir_a.GetFiles("*").Select(t => t.Name).ToList();
            List<string> list_cildren_b = dir_b.GetFiles("*").Select(t => t.Name).ToList();
            // SequenceEqual is order-sensitive, so both listings must come back in the same order;
            // file contents, sizes and dates are not compared.
            if (!list_cildren_a.SequenceEqual(list_cildren_b))
            {
                return false;
            }

            //папки в корне папок
            //проверка вложенных файлов
            list_cildren_a = dir_a.GetDirectories("*").Select(t => t.Name).ToList();
            list_cildren_b = dir_b.GetDirectories("*").Select(t => t.Name).ToList();
            if (!list_cildren_a.SequenceEqual(list_cildren_b))
            {
                return false;
            }

            //рекурсия
            for (int i = 0; i < list_cildren_a.Count; i++)
            {
                // The name lists are equal at this point, so index i names the same subfolder on
                // both sides.
                string path_ch_a = Path.Combine(pathA, list_cildren_a[i]);
                string path_ch_b = Path.Combine(pathB, list_cildren_b[i]);

                if (!IdenticalDirectories(path_ch_a, path_ch_b))
                {
                    return false;
                }
            }

            return true;
        }

    }
}
