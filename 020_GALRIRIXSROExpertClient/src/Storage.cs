/*
 * Keeps a set of named objects in memory and writes them into, or reads them back from, one zip
 * archive whose entry names are the keys. SaveData stores string entries as the bytes of the file
 * the string names, and stores every other object as XML serialized to a temporary file. LoadData
 * and LoadFromFile deserialize XML after passing it through SRO_v1_0_to_v1_1, which upgrades
 * documents marked version 1.0 to 1.1 by rewriting deal, contract and policy elements.
 * SaveEntityToFile and SaveEntityToFileSafe copy one raw entry out to a file. Every instance
 * method works on the archive path given to the constructor, and the reading methods need that
 * archive to exist already.
 */
using System;
using System.IO;
using System.Collections;
using System.Text;
using System.Xml;
using System.Xml.Serialization;
using log4net;
using ICSharpCode.SharpZipLib;
using ICSharpCode.SharpZipLib.Zip;
using ICSharpCode.SharpZipLib.Checksum;

namespace GALRIRIX.SROExpert.Client
{
    /// <summary>
    /// Summary description for Storage.
    /// </summary>
    public class Storage
    {
        /// <summary>
        /// Path of the archive, also used as the prefix of the temporary files SaveData writes.
        /// </summary>
        private string fileName;
        /// <summary>
        /// Maps each key to its entity. A key also becomes a zip entry name, and Hashtable rejects
        /// duplicate keys.
        /// </summary>
        private Hashtable entities;
        private static ILog logger = LogManager.GetLogger("Storage");

        public Storage(string fname) 
        {
            fileName = fname;
            entities = new Hashtable();
            // ZipStrings.CodePage is static, so this sets the entry-name code page for every zip
            // operation in the process, not only for this instance.
            ZipStrings.CodePage = 866;
        }

        public void Add(string key, object entity) 
        {
            // Throws ArgumentException if the key is already present or is null.
            entities.Add(key, entity);
        }

        public object this[string key] 
        {
            get 
            {
                // Reads only the in-memory set, not the archive, and returns null for a key that
                // was never added.
                return entities[key];
            }
        }

        public void SaveData()
        { 
            // Rebuilds the whole archive from the in-memory entities. Any entry that was on disk
            // but was not added to this instance is lost.
            ZipOutputStream zipout = null;
            try 
            {
                Crc32 crc = new Crc32();
                // File.Create truncates an existing archive before any entry is written.
                zipout = new ZipOutputStream(File.Create(fileName));
                // Level 9 is the highest Deflate compression.
                zipout.SetLevel(9);
                foreach (string key in entities.Keys)
                {
                    object entity = entities[key];
                    // With fileName "data.zip" and key "plan", the temporary file is
                    // "data.zip-plan.tmp". For a string entity the string itself replaces this
                    // path.
                    string tempFileName = fileName + "-" + key +".tmp";
                    // we support string objects and xml objects directly (serializable objects)
                    // all other objects must be serialized
                    if (entity.GetType()==typeof(string))
                        tempFileName = entity.ToString();
                    else
                        SaveToFile(tempFileName, entity, entity.GetType());
                    // The whole file is read into memory, and its length becomes the entry's
                    // uncompressed size.
                    FileStream fs = File.OpenRead(tempFileName);
                    byte[] buffer = new byte[fs.Length];
                    fs.Read(buffer, 0, buffer.Length);

                    // Prepare zip output entry
                    ZipEntry entry = new ZipEntry(key);
                    // Only the date part is stored, with the time of day set to midnight.
                    entry.DateTime = DateTime.Now.Date;
                    entry.Size = fs.Length;
                    fs.Close();
                    // A single Crc32 is shared across the loop. Without Reset, each entry's
                    // checksum would also cover the bytes of the entries before it.
                    crc.Reset();
                    crc.Update(buffer);
                    entry.Crc = crc.Value;

                    // Save zip output sream
                    zipout.PutNextEntry(entry);
                    zipout.Write(buffer, 0, buffer.Length);

                    // delete temp files if it is XML
                    if (entity.GetType() != typeof(string))
                        File.Delete(tempFileName);
                }
            } 
            catch (Exception e) 
            {
                // Any failure is rewrapped here. The finally block still finishes the archive,
                // which then holds the entries written before the failure.
                throw new ApplicationException("Storage: SaveData failed", e);
            } 
            finally 
            {
                if (zipout != null) 
                {
                    // Finish writes the zip central directory. Without it the archive cannot be
                    // read back as a valid zip.
                    zipout.Finish();
                    zipout.Close();
                }
            }
        }

        /// <summary>
        /// Reads forward through the stream and stops at the first entry whose name matches
        /// exactly, case-sensitively. The stream is then positioned at that entry's data, so the
        /// caller's next Read returns its bytes. A null result means the whole stream was consumed.
        /// </summary>
        private ZipEntry FindEntity(ZipInputStream s, string key)
        {
            ZipEntry entry;
            while ((entry = s.GetNextEntry()) != null)
            {
                if (entry.Name == key)
                    return entry;
            }
            return null;
        }

        /// <summary>
        /// Copies one entry's uncompressed bytes to dst_file_name. It throws if the archive or the
        /// key is missing, and it creates or truncates the destination only after the key is found.
        /// </summary>
        public void SaveEntityToFile(string key, string dst_file_name)
        {
            if (!File.Exists(fileName))
                throw new ApplicationException(String.Format("Storage: File {0} not found", fileName));
            ZipInputStream zipin = null;
            FileStream fout = null;
            BinaryWriter writer = null;
            try
            {
                zipin = new ZipInputStream(File.OpenRead(fileName));
                ZipEntry entry = FindEntity(zipin, key);
                if (entry == null)
                    throw new ApplicationException(String.Format("Storage: entity '{0}' not found in storage", key));
                fout = new FileStream(dst_file_name, FileMode.Create, FileAccess.Write);
                writer = new BinaryWriter(fout);
                // bufferSize is reused as the count of bytes returned by each Read, and the loop
                // ends when Read returns 0.
                int bufferSize = 2048;
                byte[] buffer = new byte[bufferSize];
                while((bufferSize = zipin.Read(buffer, 0, buffer.Length)) > 0)
                {
                    writer.Write(buffer, 0, bufferSize);
                    writer.Flush();
                }
            }
            finally 
            {
                if (fout != null) 
                    fout.Close();

                if (writer != null)
                    writer.Close();

                if (zipin != null) 
                {
                    zipin.Close();
                }
            }
        }

        /// <summary>
        /// Works like SaveEntityToFile, except that a missing key does nothing and leaves no
        /// destination file. A missing archive still throws.
        /// </summary>
        public void SaveEntityToFileSafe(string key, string dst_file_name)
        {
            if (!File.Exists(fileName))
                throw new ApplicationException(String.Format("Storage: File {0} not found", fileName));
            ZipInputStream zipin = null;
            FileStream fout = null;
            BinaryWriter writer = null;
            try
            {
                zipin = new ZipInputStream(File.OpenRead(fileName));
                ZipEntry entry = FindEntity(zipin, key);
                if (entry != null)
                {
                    fout = new FileStream(dst_file_name, FileMode.Create, FileAccess.Write);
                    writer = new BinaryWriter(fout);
                    int bufferSize = 2048;
                    byte[] buffer = new byte[bufferSize];
                    while ((bufferSize = zipin.Read(buffer, 0, buffer.Length)) > 0)
                    {
                        writer.Write(buffer, 0, bufferSize);
                        writer.Flush();
                    }
                }
            }
            finally 
            {
                if (fout != null) 
                    fout.Close();

                if (writer != null)
                    writer.Close();

                if (zipin != null) 
                {
                    zipin.Close();
                }
            }
        }

        /// <summary>
        /// Returns the first entry with the given name and at least one byte of data, deserialized
        /// as the given type. An entry with that name but no data is skipped and the search goes
        /// on.
        /// </summary>
        public object LoadData(string key, Type type) 
        {
            // This check sits outside the try, so its exception reaches the caller unwrapped. The
            // not-found exception below is thrown inside the try and arrives wrapped as "LoadData
            // failed".
            if (!File.Exists(fileName))
                throw new ApplicationException(String.Format("Storage: File {0} not found", fileName));
            ZipInputStream s = null;
            try 
            {
                bool found = false;
                s = new ZipInputStream(File.OpenRead(fileName));
                ZipEntry entry;
                while ((entry = s.GetNextEntry()) != null)
				{
                    // read input stream and check crc (not checked)
                    // search for key attribute i.e. entry.Name
                    if (entry.Name == key) 
                    {
                        // cerate a buffer with size 2048 bytes
                        int bufferSize = 2048;
                        byte[] buffer = new byte[bufferSize];
                        ArrayList data = new ArrayList();
                        while (true)
                        {
                            bufferSize = s.Read(buffer, 0, buffer.Length);
                            if (bufferSize <= 0)
                                break;
                            // resize buffer
                            Array resizedBuffer = Array.CreateInstance(typeof(byte), bufferSize);
                            // Only the bytes actually read are copied. For example, a last chunk
                            // of 300 bytes adds 300 bytes and not the 1748 stale bytes after them.
                            Array.Copy(buffer, resizedBuffer, bufferSize);
                            // The ArrayList holds each byte boxed, and LoadFromMemory turns them
                            // back into a byte array.
                            data.AddRange(resizedBuffer);
                        }
                        if (data.Count>0)
                        {
                            object entity = LoadFromMemory(data, type);;
                            found = true;
                            return entity;
                        }
                    }
                }

                if (!found)
                    throw new ApplicationException(String.Format("Storage: entity '{0}' not found in storage", key));

                return null;
            } 
            catch (Exception e) 
            {
                throw new ApplicationException("Storage: LoadData failed", e);
            } 
            finally 
            {
                if (s != null) 
                {
                    s.Close();
                }
            }
        }
 
        /// <summary>
        /// Writes the object as XML using the system default encoding and overwrites any existing
        /// file. Any error is rewrapped as "Save failed".
        /// </summary>
        public static void SaveToFile(string fname, object entity, Type type) 
        {
            try 
            {
                XmlSerializer formatter = new XmlSerializer(type);
                StreamWriter writer = new StreamWriter(fname, false, Encoding.Default);
                formatter.Serialize(writer, entity);
                writer.Close();
            } 
            catch (Exception e) 
            {
                throw new ApplicationException("Save failed", e);
            }
        }

        public static object LoadFromMemory(ArrayList data, Type type)
        {
            XmlSerializer formatter = new XmlSerializer(type);
            // ToArray(typeof(byte)) needs every element to be a byte, which holds for lists built
            // by LoadData.
            MemoryStream memStream = new MemoryStream((byte[])data.ToArray(typeof(byte)));
            // The bytes are decoded with Encoding.Default, the same encoding SaveToFile writes
            // with, and then upgraded before deserializing.
            return formatter.Deserialize(SRO_v1_0_to_v1_1(new StreamReader(memStream, Encoding.Default)));
        }

        /// <summary>
        /// Same pipeline as LoadFromMemory, but reads a plain XML file. The missing-file exception
        /// is thrown before the try, while all later errors are wrapped as "Load failed".
        /// </summary>
        public static object LoadFromFile(string fname, Type type) 
        {
            if (!File.Exists(fname))
                throw new ApplicationException(String.Format("File {0} not found", fname));
            try 
            {
                XmlSerializer formatter = new XmlSerializer(type);
                StreamReader inputReader = new StreamReader(fname, Encoding.Default);
                object entity = formatter.Deserialize(SRO_v1_0_to_v1_1(inputReader));
                inputReader.Close();
                return entity;
            } 
            catch (Exception e) 
            {
                throw new ApplicationException("Load failed", e);
            }
        }

        private static MemoryStream SRO_v1_0_to_v1_1(StreamReader reader) 
        {            
            // The text is re-encoded with Encoding.Default so that XmlDocument.Load parses bytes
            // in the same encoding that the output is written in.
            System.IO.MemoryStream readerStream = new System.IO.MemoryStream(System.Text.Encoding.Default.GetBytes(reader.ReadToEnd()));
            logger.Debug("Parsing input data...");
            System.Xml.XmlDocument xmlDoc = new System.Xml.XmlDocument();
            // With no resolver, external DTDs and entities are not fetched while loading.
            xmlDoc.XmlResolver = null;
            xmlDoc.Load(readerStream);
            logger.Info("Excluding version info...");
            // The document needs at least one version element, and the first one decides whether
            // an upgrade runs.
            string version = xmlDoc.GetElementsByTagName("version")[0].InnerText;
            logger.InfoFormat("Data model version {0}, current data model verion {1}", version, 1.1m);
            // Only the exact text "1.0" triggers the upgrade. Any other version, including 1.1,
            // passes through unchanged.
            if (version.Equals("1.0"))
            {
                logger.Info("Updating data model...");
                // time savinng accounts
                foreach (XmlNode node in xmlDoc.GetElementsByTagName("actual_deal"))
                {
                    PreserveAccountTimeSaving(xmlDoc, node);
                }
                foreach (XmlNode node in xmlDoc.GetElementsByTagName("planned_deal"))
                {
                    PreserveAccountTimeSaving(xmlDoc, node);
                }

                // insurance contracts
                foreach (XmlNode node in xmlDoc.GetElementsByTagName("contract"))
                {
                    PreserveAccountTimeSaving(xmlDoc, node);
                }

                // insurance policies
                foreach (XmlNode node in xmlDoc.GetElementsByTagName("insurancePolicy"))
                {
                    PreserveAccountTimeSaving(xmlDoc, node);
                }

                // Marking the document 1.1 means a later load of this output will not run the
                // upgrade again.
                xmlDoc.GetElementsByTagName("version")[0].InnerText = "1.1";
            }
            logger.Info("Return...");
            logger.Debug("Write XMLDOC back...");
            System.IO.MemoryStream outputStream = new System.IO.MemoryStream();
            System.IO.StreamWriter outputWriter = new System.IO.StreamWriter(outputStream, System.Text.Encoding.Default);
            // Closing the writer flushes the XML into outputStream before it is wrapped in a new
            // stream at position 0 for the deserializer.
            xmlDoc.Save(outputWriter);
            outputWriter.Close();
            return new MemoryStream(outputStream.GetBuffer());
        }

        /// <summary>
        /// Needs salary, amount and expiration child elements on the node. For example, salary
        /// "500" sets amount to "500" and adds regularity MONTHLY, while salary "0" leaves amount
        /// as it was.
        /// </summary>
        private static void PreserveAccountTimeSaving(System.Xml.XmlDocument xmlDoc, XmlNode node)
        {
            // create two standing payment regulations from salary and expiration
            XmlNode salaryNode = node.SelectSingleNode("salary");
            XmlNode amountNode = node.SelectSingleNode("amount");
            XmlNode expirationNode = node.SelectSingleNode("expiration");
            if (!salaryNode.InnerText.Equals("0"))
            {
                amountNode.InnerText = salaryNode.InnerText;
                XmlNode regularityNode = xmlDoc.CreateElement("regularity"); 
                regularityNode.InnerText = "MONTHLY";
                node.AppendChild(regularityNode);
            }

            XmlNode expireNode = null;
            // "0001-01-01T00:00:00" is the XML form of DateTime.MinValue and is treated as no
            // expiration, so no new expiration element is built.
            if (!expirationNode.InnerText.StartsWith("0001-01-01T00:00:00"))
            {
                // The new expiration wraps a type STRICT and a date copied from the old flat
                // value.
                expireNode = xmlDoc.CreateElement("expiration");
                XmlNode typeNode = xmlDoc.CreateElement("type");
                typeNode.InnerText = "STRICT";
                expireNode.AppendChild(typeNode);
                XmlNode dateNode = xmlDoc.CreateElement("date");
                dateNode.InnerText = expirationNode.InnerText;
                expireNode.AppendChild(dateNode);
            }

            // The old salary and flat expiration are removed in every case. The new expiration was
            // built from the old text first and is appended after the removal, so it ends up as
            // the node's last child.
            salaryNode.ParentNode.RemoveChild(salaryNode);
            expirationNode.ParentNode.RemoveChild(expirationNode);

            if (expireNode != null)
                node.AppendChild(expireNode);
       }
    }
}
