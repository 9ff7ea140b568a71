/*
 * Reads and writes envelope-template archives. Import checks that the zip exists and unpacks it
 * with ExtractFiles into the img folder under the application start path. It then deserializes the
 * extracted settings.xml into a ConstrCommon through DeserializeSettings and deletes that XML,
 * leaving the extracted images in place. ImportNotification imports one fixed archive and copies
 * its two field sets into the caller's ref parameters. CompressFiles works the other way:
 * ConvertFileRaw turns a list of paths into ZipFileNameEntry records, and each existing file is
 * written into a new zip at maximum compression. Errors on a single entry are logged and skipped,
 * while any other failure is logged and rethrown wrapped in a plain Exception.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using System.IO;
using System.Xml.Serialization;

using ICSharpCode.SharpZipLib.Zip;
using System.Xml;

using System.Drawing;

using log4net;
using GALRIRIX.PrintEnvelope.CustomBlank;

namespace GALRIRIX.PrintEnvelope
{
    /// <summary>
    /// Инструменты для работы с шаблоном конверта
    /// </summary>
    public class ConstrUtils
    {
        /// <summary>
        /// Shared log4net logger that the catch blocks of this class write to before skipping an
        /// entry or rethrowing.
        /// </summary>
        protected static ILog log = log4net.LogManager.GetLogger(typeof(ConstrUtils));

        /// <summary>
        /// Функция достает из архива ZIP данные по размещению полей на бланке
        /// (это достается файл настроек и параметры изображений)
        /// </summary>
        /// <param name="AConstrFieldsTo">параметры для корреспондента</param>
        /// <param name="AConstrFieldsFrom">параметры для отправителя</param>
        public static void ImportNotification(ref ConstrFields AConstrFieldsTo, ref ConstrFields AConstrFieldsFrom)
        {
            //Импортируем настройки для извещений
            ConstrCommon settings = Import(Application.StartupPath + @"\ConstrSettings\pe_f119_settings.zip");
            // Import returns null when the archive or its settings.xml is missing, and in that
            // case the ref arguments keep whatever values the caller passed in.
            if (settings != null)
            {
                AConstrFieldsTo = settings.ConstrFieldsTo;
                AConstrFieldsFrom = settings.ConstrFieldsFrom;
            }
        }
        /// <summary>
        /// Функция распаковывает файл-архив с настройками и с данными изображений для бланков
        /// </summary>
        /// <param name="fileZip">путь к файлу архиву</param>
        public static ConstrCommon Import(string fileZip)
        {
            //Функция возвращает распакованные файлы в указанный путь
            string ImgCurrentPath = Application.StartupPath + @"\img\";
            // The settings file is looked for directly in the extraction folder, so the archive
            // must hold settings.xml at its root and not inside a subfolder.
            const string constImageFileName = "settings.xml";
            string imageName = ImgCurrentPath + constImageFileName;

            if (File.Exists(fileZip))
            {
                // Extraction overwrites files of the same name already in the img folder, because
                // File.Create truncates an existing file.
                ExtractFiles(fileZip, ImgCurrentPath);
                if (File.Exists(imageName))
                {
                    // DeserializeSettings points both image paths into this same folder, so the
                    // extracted images must stay there after the settings file is removed.
                    var constrCommon = DeserializeSettings(imageName);
                    // Only the settings XML is deleted; the extracted images remain on disk.
                    File.Delete(imageName);
                    return constrCommon;
                }
                else
                    CommonUtils.AlertWarning(null, String.Format("Не найдей файл настроек: {0}", Path.GetFileName(imageName)));
            }
            // Null means either no archive at that path or no settings.xml after extracting it;
            // only the second case also shows a warning to the user.
            return null;
        }
        /// <summary>
        /// Преобразует список файлов в записи для упаковки в файл-архив
        /// </summary>
        /// <param name="files">файлы для упаковки</param>
        static IList ConvertFileRaw(string[] files)
        {
            //Массив с файлами, которые будут упакованы в файл-архив
            var listFile = new System.Collections.ArrayList();
            // Paths that are not existing files are dropped without notice, so an empty or
            // all-missing array yields an empty list.
            foreach (string filename in files)
            {
                if (File.Exists(filename))
                {
                    // The folder and the bare file name are stored separately, so C:\a\img.png
                    // becomes ("C:\a", "img.png"); CompressFiles rejoins them to read the file but
                    // stores only the bare name in the zip, which flattens any folder structure.
                    listFile.Add(new ZipFileNameEntry(Path.GetDirectoryName(filename), Path.GetFileName(filename)));
                }
            }

            return listFile;
        }
        /// <summary>
        /// Достать из файла сериализованного боланка его объект
        /// </summary>
        /// <param name="fileName">Путь к файлу сериализованного боланка</param>
        /// <returns>объект боланка</returns>
        public static ConstrCommon DeserializeSettings(string fileName)
        {
            try
            {
                // The XML must have ConstrCommon as its root; a malformed file, or one lacking
                // ConstrFieldsFrom or ConstrFieldsTo, ends in the catch below.
                System.Xml.Serialization.XmlSerializer serializer = new XmlSerializer(typeof(ConstrCommon));
                StreamReader reader = new StreamReader(fileName);
                var constrCommon = new ConstrCommon();
                constrCommon = (ConstrCommon)serializer.Deserialize(reader);

                //корректируем пути к файлам изображениям
                var pathFile = Path.GetDirectoryName(fileName) + @"\";
                // Each stored image path keeps only its file name and is prefixed with the
                // settings file's folder, so a stored D:\old\from.png read from
                // C:\app\img\settings.xml becomes C:\app\img\from.png.
                constrCommon.ConstrFieldsFrom.imgName = pathFile + Path.GetFileName(constrCommon.ConstrFieldsFrom.imgName);
                constrCommon.ConstrFieldsTo.imgName = pathFile + Path.GetFileName(constrCommon.ConstrFieldsTo.imgName);

                reader.Close();

                return constrCommon;
            }
            catch (Exception e)
            {
                log.Error(@"Error in DeserializeSettings", e);
                // Any failure, including a missing file or bad XML, is logged and rethrown as a
                // plain Exception with the original as InnerException.
                throw new Exception(@"Error in DeserializeSettings", e);
            }
        }

        /// <summary>
        /// Функция упаковывает указанные файлы в файл-архив
        /// </summary>
        /// <param name="compressFile">имя сжатого файла</param>
        /// <param name="files">файлы для упаковки</param>
        public static void CompressFiles(string compressFile, string[] files)
        {
            try
            {
                // File.Create replaces any archive that already exists at that path.
                using (ZipOutputStream s = new ZipOutputStream(File.Create(compressFile)))
                {
                    // SetLevel(9) selects the strongest Deflate compression.
                    s.SetLevel(9);
                    //Проходим по преобразованному списку
                    foreach (ZipFileNameEntry file in ConvertFileRaw(files))
                    {
                        // Rebuilds the on-disk source path from the folder and name that
                        // ConvertFileRaw split apart.
                        var filePath = String.Format(@"{0}\{1}", file.CurrentPath, file.Path);
                        if (Directory.Exists(filePath))
                        {
                            var entry = new ZipEntry(file.Path);
                            entry.DateTime = DateTime.Now;
                            s.PutNextEntry(entry);
                        }
                        if (File.Exists(filePath))
                        {
                            // Используем Try для Skip'а ошибок чтения/записи файлов
                            try
                            {
                                using (FileStream fileStreamIn = File.OpenRead(filePath))
                                {
                                    var entry = new ZipEntry(file.Path);
                                    entry.DateTime = DateTime.Now;
                                    // The uncompressed length is set before PutNextEntry so the
                                    // entry header can record it.
                                    entry.Size = fileStreamIn.Length;

                                    s.PutNextEntry(entry);

                                    // The file is copied in 1 KB chunks until Read returns 0 at
                                    // end of file; sourceBytes is reused to hold the count
                                    // actually read, which may be smaller than the buffer on the
                                    // last chunk.
                                    int sourceBytes = 1024; //пишем файлы по 1Кб
                                    byte[] buffer = new byte[sourceBytes];
                                    bool readBufferAfterFinish = false;
                                    while (!readBufferAfterFinish)
                                    {
                                        sourceBytes = fileStreamIn.Read(buffer, 0, buffer.Length);
                                        if (sourceBytes > 0)
                                        {
                                            s.Write(buffer, 0, sourceBytes);
                                        }
                                        else
                                        {
                                            readBufferAfterFinish = true;
                                        }
                                    }
                                    fileStreamIn.Close();
                                }
                            }
                            catch (Exception ees)
                            {
                                // A file that cannot be read is logged and left out, and the
                                // archive is still completed with the remaining files.
                                log.Error("Error in CompressFiles File: " + filePath, ees);
                            }
                        }
                    }
                    // Finish writes the zip central directory, and without it the archive cannot
                    // be read back.
                    s.Finish();
                    s.Close();
                }
            }
            catch (Exception e)
            {
                log.Error(@"Error in CompressFiles", e);
                // Failures outside a single file, such as being unable to create the archive, are
                // logged and rethrown wrapped.
                throw new Exception(@"Error in CompressFiles", e);
            }
        }

        /// <summary>
        /// Возвращает полный путь записи архива внутри папки распаковки или null, если путь выходит за ее пределы
        /// </summary>
        private static string GetEntryPath(string baseDir, string entryName)
        {
            // A null or empty base folder means the current directory.
            string root = Path.GetFullPath(String.IsNullOrEmpty(baseDir) ? "." : baseDir);
            // The trailing separator stops a sibling folder such as C:\img2 from passing the
            // prefix test for C:\img.
            string rootDir = root.EndsWith(Path.DirectorySeparatorChar.ToString()) ? root : root + Path.DirectorySeparatorChar;
            // GetFullPath resolves ".." segments, so base C:\app\img\ with entry ../x.dll gives
            // C:\app\x.dll, which fails the prefix test below and returns null.
            string full = Path.GetFullPath(Path.Combine(rootDir, entryName));
            // The second test also accepts an entry that resolves to the base folder itself, such
            // as "./", and both comparisons ignore case as Windows paths do.
            if (full.StartsWith(rootDir, StringComparison.OrdinalIgnoreCase)
                || String.Equals(full.TrimEnd(Path.DirectorySeparatorChar), rootDir.TrimEnd(Path.DirectorySeparatorChar), StringComparison.OrdinalIgnoreCase))
                return full;
            return null;
        }

        /// <summary>
        /// Метод для распаковки файла-архива в указанную директорию
        /// </summary>
        /// <param name="fileZip">файл-архив для распаковки</param>
        /// <param name="OutCurrentPath">путь для распаковки</param>
        static void ExtractFiles(string fileZip, string OutCurrentPath)
        {
            try
            {
                {
                    // Entries are read in sequence: after each GetNextEntry, reads from s return
                    // that entry's decompressed bytes until the entry ends.
                    using (ZipInputStream s = new ZipInputStream(File.OpenRead(fileZip)))
                    {
                        ZipEntry theEntry;
                        while ((theEntry = s.GetNextEntry()) != null)
                        {
                            // The trailing slash is stripped only for log messages; output paths
                            // are built from the unmodified theEntry.Name.
                            string extractFilename = theEntry.Name;
                            if (extractFilename.EndsWith("/"))
                                extractFilename = extractFilename.Remove(extractFilename.Length - 1, 1);

                            // Directory entries become folders only when they resolve inside
                            // OutCurrentPath; any other directory entry is logged and skipped.
                            if (theEntry.IsDirectory)
                            {
                                string dirPath = GetEntryPath(OutCurrentPath, theEntry.Name);
                                if (dirPath != null)
                                    Directory.CreateDirectory(dirPath);
                                else
                                    log.Error("Error in ExtractFiles Directory: " + extractFilename);
                            }
                            else
                            {
                                // Используем Try для Skip'а ошибок чтения/записи файлов
                                try
                                {
                                    // A file entry that resolves outside the extraction folder
                                    // throws here, is caught below and is skipped like any other
                                    // per-file error.
                                    string outFilePath = GetEntryPath(OutCurrentPath, theEntry.Name);
                                    if (outFilePath == null)
                                        throw new IOException("Entry path is outside of the extraction folder: " + theEntry.Name);
                                    //Создаем папку для файла
                                    if (!Directory.Exists(Path.GetDirectoryName(outFilePath)))
                                        Directory.CreateDirectory(Path.GetDirectoryName(outFilePath));
                                    // File.Create overwrites any existing file with the same name.
                                    using (FileStream streamWriter = File.Create(outFilePath))
                                    {
                                        int size = 1024; // Записываем файл блоками по 1Кб
                                        byte[] data = new byte[size];
                                        bool readBuf = true;
                                        while (readBuf)
                                        {
                                            // Read returns 0 at the end of the current entry, not
                                            // at the end of the whole archive.
                                            size = s.Read(data, 0, data.Length);
                                            if (size > 0)
                                            {
                                                streamWriter.Write(data, 0, size);
                                            }
                                            else
                                            {
                                                readBuf = false; ;
                                            }
                                        }
                                        streamWriter.Close();
                                    }
                                }
                                catch (Exception ees)
                                {
                                    // A failure on one entry is logged and extraction carries on
                                    // with the next entry.
                                    log.Error("Error in ExtractFiles File: " + extractFilename, ees);
                                }
                            }
                        }
                        s.Close();
                    }
                }
            }
            catch (Exception e)
            {
                log.Error(@"Error in ExtractFiles", e);
                // Errors opening or walking the archive itself are logged and rethrown wrapped;
                // Import does not catch them.
                throw new Exception(@"Error in ExtractFiles", e);
            }
        }
    }
}
