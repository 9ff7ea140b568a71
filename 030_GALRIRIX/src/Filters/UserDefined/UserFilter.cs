/*
 * Keeps one shared store of named user filters, a Hashtable from filter-type name to an ArrayList
 * of NamedCustomDBFilter. It is persisted with SOAP serialization to an XML file under the
 * per-user or common application data folder, or moved through raw or zipped byte arrays. Loading
 * writes bytes into memStream, then Deserialize replaces the table. Any failure, or an empty
 * source, falls back to FillNewFiltersDefault, which rebuilds empty lists from UserFilterTypeEnum.
 * The static settings, the enum above all, must be set before loading. Edits change only the table
 * until SaveUserFilterFile serializes it and writes the file.
 */
using System;
using System.Collections;
using System.IO;
using System.Runtime.Serialization.Formatters.Soap;
using System.Windows.Forms;
using GALRIRIX.Common;
using GALRIRIX.Filters.Common.Zip;
using GALRIRIX.Filters.Interface;
using log4net;
namespace GALRIRIX.Filters.UserDefined
{
    public class UserFilter
    {
        #region private members
        private static ILog log = LogManager.GetLogger(typeof(Alert));
        private static UserFilter userFilter = null;
        private static bool isUserDirectory = false;
        private static string appName = "EvvoTo";
        private static string filterFileName = "UserFilters.xml";
        private static Type userFilterTypeEnum = null;
        private static System.Windows.Forms.Form formForAlert = null;
        /// <summary>
        /// The live filter table. Deserialize replaces it wholesale, and edits act on it directly.
        /// </summary>
        private Hashtable newFilters;
        /// <summary>
        /// The serialized image of newFilters. It stays null until a load or save, and the buffer
        /// properties fill it with defaults on demand.
        /// </summary>
        private MemoryStream memStream;
        #endregion
        #region public properties
        public static UserFilter Instance
        {
            get
            {
                // Created lazily on first access; the private constructor allows no other
                // instance.
                if (userFilter == null)
                    userFilter = new UserFilter();
                return userFilter;
            }
        }
        public static Type UserFilterTypeEnum
        {
            get { return UserFilter.userFilterTypeEnum; }
            set 
            {
                // A type that is not an enum is rejected with an error alert, and the previous
                // value is kept.
                if (value.IsEnum)
                    userFilterTypeEnum = value;
                else
                    Alert.Error(formForAlert, "Не задано перечисление типов пользовательских фильтров", null);
            }
        }
        public static string ApplicationName
        {
            get { return appName; }
            // An empty name is ignored and keeps the previous one.
            set { appName = value.Length > 0 ? value : appName; }
        }
        public static string ApplicationDirectoryName
        {
            get
            {
                // Uses roaming per-user data when IsUserDirectory is set, otherwise machine-wide
                // data. Reading this property creates the folder if it is missing.
                DirectoryInfo dir 
                    = new DirectoryInfo(
                    System.IO.Path.Combine(Environment.GetFolderPath(IsUserDirectory ? Environment.SpecialFolder.ApplicationData : Environment.SpecialFolder.CommonApplicationData), 
                    ApplicationName));

                if (!dir.Exists)
                    dir.Create();
                return dir.FullName;
            }
        }
        public static FileInfo UserFilterFile
        {
            // A new FileInfo is made on each read, so Exists reflects the disk at that moment.
            get { return new FileInfo(System.IO.Path.Combine(ApplicationDirectoryName, filterFileName)); }
        }
        public static string UserFilterFileName
        {
            get { return UserFilterFile.FullName; }
        }
        public static bool IsUserDirectory
        {
            get { return isUserDirectory; }
            set { isUserDirectory = value; }
        }
        public static Form FormForAlert
        {
            get { return formForAlert; }
            set { formForAlert = value; }
        }
        public Stream FilterFileStream
        {
            get
            {
                // Each read opens a new stream, creating an empty file if none exists; the caller
                // must close it.
                return new FileStream(UserFilterFileName, FileMode.OpenOrCreate);
            }
        }
        public Stream FilterStream
        {
            get
            {
                if (memStream == null)
                    FillNewFiltersDefault();
                return memStream;

            }
        }
        public byte[] StreamBuffer
        {
            get
            {
                if (memStream == null)
                    FillNewFiltersDefault();
                return memStream.ToArray();
            }
        }
        public byte[] ZippedBuffer
        {
            get
            {
                if (memStream == null)
                    FillNewFiltersDefault();
                // The entry name must match the one FillStreamFromZippedBytes extracts.
                return ZipUtilities.CompressBytes("userfilters.xml", memStream.ToArray());
            }
        }
        #endregion
        public void FillStreamFromUserFilterFile()
        {
            if (UserFilterFile.Exists)
            {
                // The whole file is read into memory and then handled exactly like bytes from any
                // other source.
                FileStream fs = new FileStream(UserFilterFileName, FileMode.Open);
                byte[] buffer = new byte[fs.Length];
                fs.Read(buffer, 0, (int)fs.Length);
                fs.Close();
                FillStreamFromBytes(buffer);
            }
            else
                FillNewFiltersDefault();
        }
        public bool FillStreamFromBytes(byte[] buffer)
        {
            // A null buffer loads the defaults, and false tells the caller that nothing was
            // restored.
            if (buffer == null)
            {
                FillNewFiltersDefault();
                return false;
            }
            // Writing leaves the position at the end; Deserialize rewinds to 0 before reading.
            memStream = new MemoryStream(buffer.Length);
            memStream.Write(buffer, 0, buffer.Length);
            return Deserialize();
        }
        public bool FillStreamFromZippedBytes(byte[] buffer)
        {
            if (buffer == null)
            {
                FillNewFiltersDefault();
                return false;
            }
            memStream = new MemoryStream(ZipUtilities.ExtractBytes("userfilters.xml", buffer));
            return Deserialize();
        }
        public void Serialize()
        {
            try
            {
                // memStream is replaced before serializing, so after a failure it holds whatever
                // was written.
                memStream = new MemoryStream();
                SoapFormatter sf = new SoapFormatter();
                sf.Serialize(memStream, newFilters);
            }
            catch (System.Exception ex)
            {
                Alert.ShowErrorBox(ex);
            }
        }
        private delegate void WarnDisplayer();
        /// <summary>
        /// Called from a worker thread, it re-invokes itself on FormForAlert's UI thread, where
        /// InvokeRequired is false. FormForAlert must be set.
        /// </summary>
        private void WarnUserFilterLoadProblem()
        {
            if (!FormForAlert.InvokeRequired)
                Alert.Warning(FormForAlert,
                "При восстановлении состояния пользовательских фильтров произошла ошибка." + Environment.NewLine + 
                "Будут установлены настройки фильтров по-умолчанию.");
            else
            {
                WarnDisplayer alert = new WarnDisplayer(WarnUserFilterLoadProblem);
                FormForAlert.Invoke(alert);
            }
        }
        /// <summary>
        /// Returns true only when a non-empty stream parses as a Hashtable. An empty or null
        /// stream, or any exception such as malformed SOAP or a wrong root type, loads the defaults
        /// and returns false; an exception also warns the user and logs.
        /// </summary>
        public bool Deserialize()
        {
            try
            {
                if ((memStream != null) && (memStream.Length > 0))
                {
                    memStream.Position = 0;
                    SoapFormatter sf = new SoapFormatter();
                    newFilters = (Hashtable)sf.Deserialize(memStream);
                    return true;
                }
                FillNewFiltersDefault();
                return false;
            }
            catch (System.Exception ex)
            {
                WarnUserFilterLoadProblem();  
                    if (ex != null)
                        log.Error("Ошибка при загрузке файла пользовательских фильтров.", ex);
                FillNewFiltersDefault();
                return false;
            }
        }
		public void SaveUserFilterFile()
		{
            FileStream fs = null;
            try
            {
                MemoryStream ms = new MemoryStream();
                // Serializes into a fresh stream and assigns it only on success, so a failed
                // serialization keeps the previous memStream. FileMode.Create then overwrites the
                // existing file.
                new SoapFormatter().Serialize(ms, newFilters);
                memStream = ms;
                fs = new FileStream(UserFilterFileName, FileMode.Create);
                fs.Write(memStream.ToArray(), 0, (int)memStream.Length);
            }
			catch (System.Exception ex)
			{
                Alert.ShowErrorBox(ex);
			}
			finally 
            {
                if (fs != null)
                    fs.Close(); 
            }
        }
        private UserFilter()
        {
            newFilters = new Hashtable();
        }
        /// <summary>
        /// Returns null for a type that has no list yet.
        /// </summary>
        public virtual ArrayList GetNamedCustomDBFilters(string userfiltertype)
        {
            return ((ArrayList)newFilters[userfiltertype]);
        }
        public virtual bool AddFilter(string userfiltertype, GALRIRIX.Filters.Interface.NamedCustomDBFilter filter)
        {
            return internalAddFilter(userfiltertype, filter);
        }
        /// <summary>
        /// Replaces the filter with the same name. The type must already have a list, because
        /// RemoveFilter dereferences it.
        /// </summary>
        public virtual bool ChangeFilter(string userfiltertype, GALRIRIX.Filters.Interface.NamedCustomDBFilter filter)
        {
            RemoveFilter(userfiltertype, filter.Name);
            return internalAddFilter(userfiltertype, filter);
        }
        public virtual bool ChangeFilter(string userfiltertype, string oldname, GALRIRIX.Filters.Interface.NamedCustomDBFilter filter)
        {
            // A rename to a name that is already taken returns false with nothing changed. Keeping
            // the same name skips the check, so the old entry is removed and the new one added.
            if (oldname != filter.Name && !CheckFilterName(userfiltertype, filter.Name))
                return false;
            RemoveFilter(userfiltertype, oldname);
            return internalAddFilter(userfiltertype, filter);
        }
        private bool internalAddFilter(string userfiltertype, GALRIRIX.Filters.Interface.NamedCustomDBFilter filter)
        {
            // Names are unique within a type; the list is created on the first add.
            if (CheckFilterName(userfiltertype, filter.Name))
            {
                if ((ArrayList)newFilters[userfiltertype] == null)
                    newFilters.Add(userfiltertype, new ArrayList());
                ((ArrayList)newFilters[userfiltertype]).Add(filter);
                return true;
            }
            return false;
        }
        /// <summary>
        /// True means the name is free. The comparison is exact and case-sensitive.
        /// </summary>
        public bool CheckFilterName(string userfiltertype, string name)
        {
            ArrayList filters = (ArrayList)newFilters[userfiltertype];
            if (filters != null)
                foreach (GALRIRIX.Filters.Interface.NamedCustomDBFilter ncdflt in filters)
                    if (ncdflt.Name == name)
                        return false;
            return true;
        }
        private NamedCustomDBFilter FindFilter(string userfiltertype, string name)
        {
            ArrayList filters = (ArrayList)newFilters[userfiltertype];
            foreach (GALRIRIX.Filters.Interface.NamedCustomDBFilter ncdflt in filters)
                if (ncdflt.Name == name)
                    return ncdflt;
            return null;
        }
        public virtual void RemoveFilter(string userfiltertype, string filtername)
        {
            ArrayList filters = (ArrayList)newFilters[userfiltertype];
            // A missing name gives null, which ArrayList.Remove ignores unless the list holds a
            // null.
            filters.Remove(FindFilter(userfiltertype, filtername));
        }
        public virtual int FilterCount(string userfiltertype)
        {
            if ((ArrayList)newFilters[userfiltertype] == null)
                return 0;
            return ((ArrayList)newFilters[userfiltertype]).Count;
        }
        private void FillNewFiltersDefault()
        {
            // Without the enum, newFilters and memStream are left untouched.
            if (userFilterTypeEnum == null)
            {
                Alert.Error(formForAlert, "Не задано перечисление типов пользовательских фильтров", null);
                return;
            }
            newFilters.Clear();
            //восполним все имеющиеся типы
            foreach (String name in Enum.GetNames(userFilterTypeEnum))
                newFilters.Add(name, new ArrayList());
            memStream = new MemoryStream();
            Serialize();
            // An existing, possibly unreadable, file is overwritten with the defaults, but no file
            // is created when it is absent.
            if (UserFilterFile.Exists)
                SaveUserFilterFile();
        }
    }
}
