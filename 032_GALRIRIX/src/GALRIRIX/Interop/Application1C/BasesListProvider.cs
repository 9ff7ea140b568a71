/*
 * Builds the list of 1C infobases for one 1C version. The 8.0 and 8.1 cases parse a list file in
 * the user's roaming application-data folder, and the 7.7 case reads registry values under HKCU
 * Software\1C\1Cv7\7.7\Titles. Any other version gets an empty list. Each entry is an
 * App1CBaseSettings that pairs a display name with a connection string written in that version's
 * syntax. The constructor fills the public BasesList field once, and nothing here refills it
 * later.
 */
using System;
using System.IO;
using System.Text;
using System.Collections;
using Microsoft.Win32;

namespace GALRIRIX.Interop.Application1C
{

    /// <summary>
    /// Предоставляет список информационных баз 1С
    /// </summary>
    public class BasesListProvider
    {
        /// <summary>
        /// Список информационных баз 1С
        /// </summary>
        public IList BasesList;

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="app1CVersion">
        /// Версия приложения 1С
        /// </param>
        public BasesListProvider(Version app1CVersion)
        {
            string fileName;

            // Every branch assigns a non-null list, so BasesList is never null after construction,
            // even when nothing is found.
            switch (app1CVersion)
            {
                case Version.r1С80:
                    fileName = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
                    // Both 8.x files are read by the same parser. Only the folder and file name
                    // differ: v8ib.lst for 8.0, ibases.v8i for 8.1.
                    fileName += "\\1C\\1Cv8\\v8ib.lst";
                    BasesList = GetBasesListFromFile(fileName);
                    break;
                case Version.r1С81:
                    fileName = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
                    fileName += "\\1C\\1Cv81\\ibases.v8i";
                    BasesList = GetBasesListFromFile(fileName);
                    break;
                case Version.r1C77:
                    BasesList = GetBasesListFrom1C77();
                    break;
                default:
                    BasesList = new ArrayList();
                    break;
            }
        }

        /// <summary>
        /// Получает список информационных баз 1С 7.7 из реестра
        /// </summary>
        private IList GetBasesListFrom1C77()
        {
            ArrayList uRes = new ArrayList();
            // Each OpenSubKey step runs only if the previous level exists. A missing key at any
            // depth leaves key null and returns an empty list instead of throwing.
            RegistryKey key = Registry.CurrentUser.OpenSubKey( "Software" );
            key = key == null ? null : key.OpenSubKey("1C");
            key = key == null ? null : key.OpenSubKey("1Cv7");
            key = key == null ? null : key.OpenSubKey("7.7");
            key = key == null ? null : key.OpenSubKey("Titles");
            if (key != null)
            {
                // Each value name becomes a /d"..." connection string, and the value's data
                // becomes the display name. For example, name C:\Base with data Trade gives
                // BaseString /d"C:\Base" and BaseName Trade.
                string[] res = key.GetValueNames();
                foreach (string keyname in res)
                {
                    App1CBaseSettings st = new App1CBaseSettings();
                    // This is the form that ConnectionParams.SetConnectionSettings77 parses, where
                    // a 'd' token with a quoted value fills LocalFile1C.
                    st.BaseString =  string.Format(@"/d""{0}""",keyname);
                    st.BaseName = key.GetValue(keyname).ToString();
                    uRes.Add(st);
                }
                key.Close();
            }
            return uRes;
        }

        /// <summary>
        /// Получает список информационных баз 1С из файла
        /// </summary>
        /// <param name="filename">
        /// Имя файла c форматом v8i
        /// </param>
        /// <returns>
        /// Список информационных баз 1С
        /// </returns>
        private IList GetBasesListFromFile(string filename)
        {
            ArrayList result = new ArrayList();
            if (File.Exists(filename))
            {
                // FileShare.Read lets other readers keep the file open while it is parsed. A
                // missing file skips this block and yields an empty list.
                FileStream fs = new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.Read);
                StreamReader sr = new StreamReader(fs, System.Text.Encoding.UTF8);
                
                string data = sr.ReadLine();
                while (data != null)
                {
                    // A line starting with '[' opens an entry. Every '[' and ']' in the line is
                    // removed to form the name, so "[Trade]" becomes "Trade".
                    if(data.Length > 0 && data[0] == '[')
                    {
                        App1CBaseSettings bs = new App1CBaseSettings();
                        bs.BaseName = data.Replace("[", "").Replace("]", "");
                        
                        // The header line itself is tested first. Lines are then skipped until one
                        // starts with "Connect=". If the file ends first, data is null and the
                        // entry is dropped.
                        while(data != null && !data.StartsWith("Connect="))
                            data = sr.ReadLine();
                        
                        if(data != null && data.StartsWith("Connect="))
                        {
                            // Every "Connect=" occurrence is removed. For example,
                            // Connect=File="C:\Base"; becomes File="C:\Base";, which is the
                            // key=value form SetConnectionSettings80 reads.
                            bs.BaseString = data.Replace("Connect=", "");
                            result.Add(bs);
                        }
                    }
                    // Advances past the current line, which after a match is the consumed Connect=
                    // line.
                    data = sr.ReadLine();
                }
                sr.Close();
                fs.Close();
            }
            return result;
        }
    }

    /// <summary>
    /// Класс информационной базы 1С
    /// </summary>
    public class App1CBaseSettings
    {
       /// <summary>
       /// Empty defaults keep both strings non-null for entries that never get a value. BaseName is
       /// the display text.
       /// </summary>
       public string BaseName = "";

       /// <summary>
       /// Holds the connection string in the syntax of the version the entry came from.
       /// </summary>
       public string BaseString = "";
        
        /// <summary>
        /// Возвращает строку, уточняющую информационную базу 1С
        /// </summary>
        /// <returns>
        /// Строку, уточняющую информационную базу
        /// </returns>
        public override string ToString()
        {
            // Converting an entry to a string yields only its display name.
            return BaseName;
        }
    }
}
