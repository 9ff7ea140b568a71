/*
 * Packages custom blank templates. To save, a blank is serialized to blank.xml with a CustomBlank
 * root, copied with its page background images into a GUID-named temp directory, and zipped flat.
 * To load, a zip is extracted into a directory, then the blank is deserialized and normalized
 * through Templates.NormalizeBlank. An older format, settings.xml read by ConstrUtils, is mapped
 * by the Convert overloads onto a blank from Templates.BuildNotifyBlank: LineAlign positions are
 * copied into text lines, then a fixed set of fields is disabled. Every XML read or write first
 * resets the thread culture through InitCulture.
 */
#region

using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Xml.Serialization;
using ICSharpCode.SharpZipLib.Core;
using ICSharpCode.SharpZipLib.Zip;
using ICSharpCode.SharpZipLib.Zip.Compression.Streams;
using log4net;

#endregion

namespace GALRIRIX.PrintEnvelope.CustomBlank
{
    public class FileUtils
    {
        /// <summary>
        /// Shared logger: MergeBlanks writes debug dumps here, and the zip methods log per-file and
        /// overall failures.
        /// </summary>
        static protected ILog log = LogManager.GetLogger(typeof(FileUtils));

        /// <summary>
        /// Builds the package in a fresh temp directory and zips its files into fileName; the
        /// finally deletes that directory recursively whether or not compression succeeded. Images
        /// missing from imgPath are skipped without error, so a package may hold only blank.xml.
        /// </summary>
        public static void SaveToPackage(string fileName, string imgPath, ICustomBlank blank)
        {
            string path = Path.Combine(Path.GetTempPath(),
                Guid.NewGuid().ToString());
            if (Directory.Exists(path))
                throw new Exception("Error in build temporary directory");

            Directory.CreateDirectory(path);
            try
            {
                // Сначала файл настроек в каталог
                string blankFileName = Path.Combine(path, "blank.xml");
                SaveToXmlFile(blankFileName, blank);

                // Теперь файлы
                foreach (IPageSpecification spec in blank.Pages)
                {
                    // BackgroundImagePath is relative: it is resolved against imgPath for the
                    // source and against the temp directory for the copy, so the archive stores
                    // the image under the name the page refers to.
                    string sourceFile = Path.Combine(imgPath, spec.BackgroundImagePath);
                    string destFile = Path.Combine(path, spec.BackgroundImagePath);
                    if (File.Exists(sourceFile)) File.Copy(sourceFile, destFile);
                }

                // Only files directly inside the temp directory are passed, and CompressFiles
                // names each entry by file name alone.
                CompressFiles(fileName, Directory.GetFiles(path));
            }
            finally
            {
                Directory.Delete(path, true);
            }
        }

        /// <summary>
        /// Replaces the calling thread's culture with a copy of the current one whose decimal
        /// separator is a comma and whose group separator is empty; it is never restored, so the
        /// change stays on the thread. Under it 1234.5f.ToString() gives "1234,5".
        /// </summary>
        private static void InitCulture()
        {
            CultureInfo currentCulture = new CultureInfo(CultureInfo.CurrentCulture.Name);
            currentCulture.NumberFormat.NumberDecimalSeparator = ",";
            currentCulture.NumberFormat.NumberGroupSeparator="";
            System.Threading.Thread.CurrentThread.CurrentCulture =  currentCulture;
        }

        /// <summary>
        /// Normalizes the blank in place through Templates.NormalizeBlank and logs the full layout
        /// before and after; every blank-loading method in this class ends here.
        /// </summary>
        static private void MergeBlanks(ICustomBlank blank)
        {
            log.Debug("До MergeBlanks");
            LogBlankInfo(blank);
            Templates.NormalizeBlank(blank);
            log.Debug("После MergeBlanks");
            LogBlankInfo(blank);
        }

        /// <summary>
        /// Only a null path is replaced: a new GUID-named temp directory is created and handed back
        /// through ref, so the caller knows where the files went. An empty string is kept, and
        /// ExtractFiles then extracts into the current directory.
        /// </summary>
        private static void CorrectPath(ref string path)
        {
            if (path == null)
            {
                path = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
                log.ErrorFormat("Путь до папки с файлом XML: {0}", path);
                if (!Directory.Exists(path))
                {
                    Directory.CreateDirectory(path);
                }
            }
        }

        /// <summary>
        /// The zip must hold blank.xml at its root. Per-file extraction errors are only logged, so
        /// a missing blank.xml surfaces as a FileNotFoundException from File.OpenRead; extracted
        /// images remain in path.
        /// </summary>
        public static ICustomBlank LoadFromPackage(string fileName, ref string path)
        {
            CorrectPath(ref path);

            ExtractFiles(fileName, path);
            return LoadFromXmlFile(Path.Combine(path, "blank.xml"));
        }

        /// <summary>
        /// Maps one old-format LineAlign onto a line: X is copied, Y is raised by 5.5, length is
        /// widened by 2, and visibility comes from active. Example: numX 10, numY 40, numZ 80 give
        /// X 10, Y 34.5, Length 82.
        /// </summary>
        static private void Convert(ITextLineLocation tlloc, LineAlign la)
        {
            tlloc.X = la.numX;
            tlloc.Y = la.numY - 5.5f;
            tlloc.Length = la.numZ + 2f;
            tlloc.Enabled = la.active;
        }

        static private void Convert(object otlloc, LineAlign la)
        {
            ITextLineLocation tlloc = (ITextLineLocation) otlloc;
            Convert(tlloc, la);
        }

        static public void Convert(IList llines, LineAlign[] alines)
        {
            int index = 0;
            foreach (ITextLineLocation tlloc in llines)
            {
                if (index < alines.Length)
                    Convert(tlloc, alines[index]);
                else
                    tlloc.Enabled = false;
                index++;
            }
        }

        /// <summary>
        /// Only the normal location receives the old positions; every line of the extra location is
        /// disabled.
        /// </summary>
        static public void Convert(IFieldSpecification field, LineAlign[] alines)
        {
            Convert(field.NormalLocation.Lines, alines);
            foreach (ITextLineLocation tlloc in field.ExtraLocation.Lines)
                tlloc.Enabled = false;
        }

        static public void Convert(Hashtable fields, string name, LineAlign[] alines)
        {
            // Keys are the upper-cased field names; a name with no field leaves the page
            // unchanged.
            IFieldSpecification field = (IFieldSpecification)fields[name.ToUpper()];
            if (field != null) Convert(field, alines);
        }

        static public void Convert(Hashtable fields, string name, FieldsLine flines)
        {
            Convert(fields, name, flines.LineAlign);
        }

        /// <summary>
        /// The first aline positions the machine-processing index field, looked up under two
        /// alternative names. The second aline, if present, sets the first line of the field named
        /// name_index and disables that field's other lines.
        /// </summary>
        static public void ConvertZipIndexes(Hashtable fields, string name_index, LineAlign[] alines)
        {
            IFieldSpecification field = (IFieldSpecification)fields["Индекс для машинной обработки".ToUpper()];
            if (field == null)
                field = (IFieldSpecification)fields["Индекс назначения для машинной обработки".ToUpper()];
            // Needs at least one aline and one normal line; otherwise the machine index field is
            // left as it was.
            if (field != null && alines.Length > 0  && field.NormalLocation.Lines.Count > 0)
            {
                ITextLineLocation tlloc = (ITextLineLocation)field.NormalLocation.Lines[0];
                // The field keeps its own length, which is saved before Convert overwrites it and
                // restored afterwards; Y is lifted a further 4.5. Example: numY 40 gives Y 40 -
                // 5.5 - 4.5 = 30.
                float length = tlloc.Length;
                Convert(tlloc, alines[0]);
                tlloc.Length = length;
                tlloc.Y -= 4.5f;
                tlloc.Enabled = alines[0].active;
            }
            if (alines.Length > 1) Convert(fields, name_index,
                                          new LineAlign[] {alines[1]});
        }

        /// <summary>
        /// Expects at least two pages: page 0 takes the name, address, index and background from
        /// ConstrFieldsTo, and page 1 takes them from ConstrFieldsFrom. Only the file name part of
        /// imgName is stored, matching the relative BackgroundImagePath that SaveToPackage resolves
        /// against a directory.
        /// </summary>
        static public void Convert(ICustomBlank blank, ConstrCommon constr)
        {
            IPageSpecification page = (IPageSpecification)blank.Pages[0];
            page.BackgroundImagePath = Path.GetFileName(constr.ConstrFieldsTo.imgName);
            Hashtable fields = FieldSpecificationUtil.PrepareHash(page.Fields);
            Convert(fields, "Строки «Кому»", constr.ConstrFieldsTo.Name);
            Convert(fields, "Строки «Куда»", constr.ConstrFieldsTo.Address);
            ConvertZipIndexes(fields, "Индекс места назначения", constr.ConstrFieldsTo.Index.LineAlign);
            IPageSpecification page1 = (IPageSpecification)blank.Pages[1];
            page1.BackgroundImagePath = Path.GetFileName(constr.ConstrFieldsFrom.imgName);
            fields = FieldSpecificationUtil.PrepareHash(page1.Fields);
            Convert(fields, "Строки «От кого»", constr.ConstrFieldsFrom.Name);
            Convert(fields, "Строки «Откуда»", constr.ConstrFieldsFrom.Address);

            ConvertZipIndexes(fields, "Индекс места отправления", constr.ConstrFieldsFrom.Index.LineAlign);
        }

        /// <summary>
        /// Reads the old settings, lays them onto a freshly built notify template, normalizes it,
        /// then disables a fixed list of fields on each page by name.
        /// </summary>
        static public ICustomBlank LoadFromOldNotifyXmlFile(string fileName)
        {
            ConstrCommon constr = ConstrUtils.DeserializeSettings(fileName);
            ICustomBlank blank = Templates.BuildNotifyBlank();
            Convert(blank, constr);
            MergeBlanks(blank);
            #region Удаление лишнего

            IPageSpecification pageFrom = blank.Pages[0] as IPageSpecification;
            foreach (IFieldSpecification fieldSpec in pageFrom.Fields)
            {
                // Listed names break out of the switch and reach the disable step below; any other
                // name hits continue and keeps its state. The page 1 loop follows the same pattern
                // with its own list.
                switch (fieldSpec.Name)
                {
                    case "Строки «От кого»":
                    case "Строки «Откуда»":
                    case "Номер идентификатора":
                    case "Почтампт":
                    case "Телефон отправителя":
                    case "Телефон получателя":
                    case "Индекс места отправления":
                        break;
                    default:
                        continue;
                }
                fieldSpec.Enabled = false;
            }
            IPageSpecification pageTo = blank.Pages[1] as IPageSpecification;
            foreach (IFieldSpecification fieldSpec in pageTo.Fields)
            {
                switch (fieldSpec.Name)
                {
                    case "Строки «Кому»":
                    case "Строки «Куда»":
                    case "Индекс назначения для машинной обработки":
                    case "Индекс места назначения":
                    case "Телефон получателя":
                    case "Исходящий номер":
                    case "Отметки отправителя":
                        break;
                    default:
                        continue;
                }
                fieldSpec.Enabled = false;
            }
            return blank;

            #endregion
        }

        /// <summary>
        /// Extracts the same way as LoadFromPackage, but builds the blank from settings.xml through
        /// LoadFromOldNotifyXmlFile instead of from blank.xml.
        /// </summary>
        static public ICustomBlank LoadFromOldNotifyPackage(string fileName, ref string path)
        {
            CorrectPath(ref path);

            ExtractFiles(fileName, path);
            string filename = Path.Combine(path, "settings.xml");
            return LoadFromOldNotifyXmlFile(filename);
        }

        static public void SaveToXmlFile(string fileName, ICustomBlank blank)
        {
            using (FileStream s = File.Create(fileName))
            {
                try
                {
                    SaveToXmlStream(blank, s);
                }
                finally
                {
                    s.Close();
                }
            }
        }

        static public ICustomBlank LoadFromXmlFile(string fileName)
        {
            ICustomBlank blank;
            XmlSerializer ser = GetXmlSerializer();
            using (FileStream s = File.OpenRead(fileName))
            {
                try
                {
                    // The thread culture is switched before deserializing, and the result is
                    // normalized by MergeBlanks before it is returned.
                    InitCulture();
                    blank = ser.Deserialize(s) as CustomBlankTemplate;
                }
                finally
                {
                    s.Close();
                }
            }
            MergeBlanks(blank);
            return blank;
        }

        /// <summary>
        /// Keeps only paths that exist as files, splitting each into directory and name for
        /// CompressFiles to rejoin.
        /// </summary>
        static private IList GetZipFileNameEntries(string[] files)
        {
            ArrayList filenames = new ArrayList();
            foreach (string path in files)
            {
                if (File.Exists(path))
                {
                    filenames.Add(new ZipFileNameEntry(Path.GetDirectoryName(path), Path.GetFileName(path)));
                }
            }
            return filenames;
        }

        /// <summary>
        /// Writes one zip entry per existing file, named by file name only, at compression level 9.
        /// An error reading a single file is logged and the loop moves on; an error creating or
        /// finishing the archive is logged and rethrown wrapped.
        /// </summary>
        static private void CompressFiles(string compressFile, string[] files)
        {
            try
            {
                using (ZipOutputStream s = new ZipOutputStream(File.Create(compressFile)))
                {
                    s.SetLevel(9);
                    foreach (ZipFileNameEntry entry in GetZipFileNameEntries(files))
                    {
                        string filename = string.Format("{0}\\{1}", entry.CurrentPath, entry.Path);
                        if (Directory.Exists(filename))
                        {
                            ZipEntry zipEntry = new ZipEntry(entry.Path);
                            zipEntry.DateTime = DateTime.Now;
                            s.PutNextEntry(zipEntry);
                        }
                        if (File.Exists(filename))
                        {
                            try
                            {
                                using (FileStream fileStream = File.OpenRead(filename))
                                {
                                    ZipEntry zipEntry = new ZipEntry(entry.Path);
                                    zipEntry.DateTime = DateTime.Now;
                                    zipEntry.Size = fileStream.Length;
                                    s.PutNextEntry(zipEntry);
                                    int bufferSize = 0x400;
                                    byte[] transferBuffer = new byte[bufferSize];
                                    bool endLoop = false;
                                    while (!endLoop)
                                    {
                                        bufferSize = fileStream.Read(transferBuffer,
                                            0, transferBuffer.Length);
                                        if (bufferSize > 0) s.Write(transferBuffer, 0, bufferSize);
                                        else endLoop = true;
                                    }
                                    fileStream.Close();
                                }
                            }
                            catch (Exception error)
                            {
                                log.Error("Error in CompressFiles File: " + filename, error);
                            }
                        }
                    }
                    // Finish writes the zip's central directory, without which the archive cannot
                    // be read.
                    s.Finish();
                    s.Close();
                }
            }
            catch (Exception error)
            {
                log.Error("Error in CompressFiles", error);
                throw new Exception("Error in CompressFiles", error);
            }
        }

        /// <summary>
        /// Extracts every entry under OutCurrentPath, or under the current directory when it is
        /// null or empty. Entries resolving outside that directory are logged and skipped,
        /// directory entries are created, and a file's parent directories are created on demand. A
        /// write failure on one file is only logged; a failure opening the archive is logged and
        /// rethrown wrapped.
        /// </summary>
        static private void ExtractFiles(string fileZip, string OutCurrentPath)
        {
            try
            {
                using (ZipInputStream s = new ZipInputStream(File.OpenRead(fileZip)))
                {
                    string basePath = Path.GetFullPath(string.IsNullOrEmpty(OutCurrentPath) ? "." : OutCurrentPath);
                    ZipEntry entry;
                    while ((entry = s.GetNextEntry()) != null)
                    {
                        string pathname = entry.Name;
                        // The trimmed name appears only in log messages; the target path comes
                        // from the untrimmed entry name.
                        if (pathname.EndsWith(@"/"))
                            pathname = pathname.Remove(pathname.Length - 1, 1);

                        string targetPath = GetExtractPath(basePath, entry.Name);
                        if (targetPath == null)
                        {
                            log.Error("Error in ExtractFiles File: " + pathname);
                            continue;
                        }

                        if (entry.IsDirectory)
                        {
                            Directory.CreateDirectory(targetPath);
                            continue;
                        }
                        try
                        {
                            if (!Directory.Exists(Path.GetDirectoryName(targetPath)))
                            {
                                Directory.CreateDirectory(Path.GetDirectoryName(targetPath));
                            }
                            using (FileStream fileStreamOut =
                                File.Create(targetPath))
                            {
                                int bufferSize = 1024;
                                byte[] transferBuffer = new byte[bufferSize];
                                bool endLoop = true;
                                // Copies the current entry in 1024-byte chunks; Read returns 0 at
                                // the end of the entry, not of the archive.
                                while (endLoop)
                                {
                                    bufferSize = s.Read(transferBuffer, 0, transferBuffer.Length);
                                    if (bufferSize > 0) fileStreamOut.Write(transferBuffer, 0, bufferSize);
                                    else endLoop = false;
                                }
                                fileStreamOut.Close();
                            }
                        }
                        catch (Exception error)
                        {
                            log.Error("Error in ExtractFiles File: " + pathname, error);
                        }
                    }
                    s.Close();
                }
            }
            catch (Exception error)
            {
                log.Error("Error in ExtractFiles", error);
                throw new Exception("Error in ExtractFiles", error);
            }
        }

        /// <summary>
        /// Returns the full path only if it is the base directory itself or lies beneath it,
        /// otherwise null, comparing case-insensitively. The root gets a trailing separator, so
        /// C:\out2 does not pass as being under C:\out. Example with base C:\out: "a\b.png" gives
        /// C:\out\a\b.png; "..\x.png" resolves to C:\x.png and yields null.
        /// </summary>
        static private string GetExtractPath(string basePath, string entryName)
        {
            string root = basePath.EndsWith(Path.DirectorySeparatorChar.ToString())
                ? basePath
                : basePath + Path.DirectorySeparatorChar;
            // Path.Combine returns entryName as is when it is rooted, and GetFullPath collapses ..
            // segments, so the prefix test catches both cases.
            string fullPath = Path.GetFullPath(Path.Combine(basePath, entryName));
            if (string.Equals(fullPath.TrimEnd(Path.DirectorySeparatorChar), root.TrimEnd(Path.DirectorySeparatorChar),
                    StringComparison.OrdinalIgnoreCase))
                return fullPath;
            if (!fullPath.StartsWith(root, StringComparison.OrdinalIgnoreCase))
                return null;
            return fullPath;
        }

        /// <summary>
        /// Saving and loading both build their serializer here, so the root element name
        /// CustomBlank always matches.
        /// </summary>
        static private XmlSerializer GetXmlSerializer()
        {
            XmlRootAttribute root = new XmlRootAttribute();
            root.ElementName = "CustomBlank";
            return new XmlSerializer(typeof (CustomBlankTemplate), root);
        }

        static private void SaveToXmlStream(ICustomBlank blank, Stream stream)
        {
            InitCulture();
            GetXmlSerializer().Serialize(stream, blank);
        }

        static public string ToXmlString(ICustomBlank blank)
        {
            using (MemoryStream ms = new MemoryStream())
            {
                try
                {
                    SaveToXmlStream(blank, ms);
                    ms.Flush();
                    ms.Seek(0, SeekOrigin.Begin);
                    using (StreamReader sr = new StreamReader(ms))
                    {
                        try
                        {
                            return sr.ReadToEnd();
                        }
                        finally
                        {
                            sr.Close();
                        }
                    }
                }
                finally
                {
                    ms.Close();
                }
            }
        }

        /// <summary>
        /// Writes the text into memory with StreamWriter's default UTF-8 encoding, rewinds and
        /// deserializes, then normalizes the result with MergeBlanks as the file loader does. The
        /// newline added by WriteLine is only whitespace after the root element.
        /// </summary>
        static public ICustomBlank ParseXmlString(string xml)
        {
            using (MemoryStream ms = new MemoryStream())
            {
                try
                {
                    using (StreamWriter sw = new StreamWriter(ms))
                    {
                        ICustomBlank res;
                        try
                        {
                            sw.WriteLine(xml);
                            sw.Flush();
                            ms.Seek(0, SeekOrigin.Begin);
                            XmlSerializer xs = GetXmlSerializer();
                            InitCulture();
                            res = xs.Deserialize(ms) as ICustomBlank;
                        }
                        finally
                        {
                            // Closing the writer also closes the memory stream, so deserialization
                            // has to be finished before this point.
                            sw.Close();
                        }
                        MergeBlanks(res);
                        return res;
                    }
                }
                finally
                {
                    ms.Close();
                }
            }
        }

        /// <summary>
        /// Copies a blank by an XML round trip; the copy also passes through MergeBlanks and comes
        /// back as a CustomBlankTemplate.
        /// </summary>
        static public ICustomBlank CloneUsingString(ICustomBlank blank)
        {
            string xml = ToXmlString(blank);
            return ParseXmlString(xml);
        }

        public static Image LoadImageFromFile(string imageFileName)
        {
            using (FileStream fileStream = File.OpenRead(imageFileName))
            {
                try
                {
                    // GDI+ may need the source stream for the life of the image, so the image is
                    // read from an in-memory copy that is left open, not from the file stream.
                    MemoryStream memoryStream = new MemoryStream();
                    fileStream.CopyTo(memoryStream);
                    // CopyTo leaves the position at the end, so it is reset for FromStream to read
                    // from the first byte.
                    memoryStream.Position = 0;
                    return Image.FromStream(memoryStream);
                }
                finally
                {
                    fileStream.Close();
                }
            }
        }

        /// <summary>
        /// Dumps the blank's name, height and width, then, per page numbered from 0, each field's
        /// name and visibility and the points and lengths of its extra and normal lines.
        /// </summary>
        static private void LogBlankInfo(ICustomBlank blank)
        {
            int pageIndex = 0;

            log.DebugFormat("* * * * * Формат бланка \"{0}\" * * * * *", blank.Name);
            log.DebugFormat("Высота: {0}; ширина: {1}", blank.Height, blank.Width);
            foreach (IPageSpecification pageSpec in blank.Pages)
            {
                log.DebugFormat("Страница №{0}", pageIndex);
                foreach (IFieldSpecification fieldSpec in pageSpec.Fields)
                {
                    log.DebugFormat("Поле \"{0}\" (видимое {1})", fieldSpec.Name, fieldSpec.Enabled);
                    log.Debug("ExtraLocation:");
                    foreach (TextLineLocation line in fieldSpec.ExtraLocation.Lines)
                    {
                        log.DebugFormat("Точка ({0}, {1}); длина ({2})", line.X, line.Y, line.Length);
                    }
                    log.Debug("NormalLocation:");
                    foreach (TextLineLocation line in fieldSpec.NormalLocation.Lines)
                    {
                        log.DebugFormat("Точка ({0}, {1}); длина ({2})", line.X, line.Y, line.Length);
                    }
                }
                pageIndex += 1;
            }

            log.Debug("* * * * * * * * * * * * * * * * *");
        }
    }
}
