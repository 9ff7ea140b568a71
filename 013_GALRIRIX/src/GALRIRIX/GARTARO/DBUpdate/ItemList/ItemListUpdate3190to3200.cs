/*
 * Sets has_pinned_file to true on item list rows that have attached files on disk, for the 3.200
 * database step. It loads every manager row and derives each manager's storage folder. Every
 * subfolder of an existing storage folder is taken as an owner folder, and its "Фотографии"
 * subfolder is searched for folders named by item GUIDs. A GUID folder counts when it holds a
 * top-level file not ending in .bnd; its name is parsed as the item id and one UPDATE runs in the
 * caller's transaction. Failures for a single GUID folder are logged and scanning continues, while
 * other failures abort the step.
 */
using log4net;
using Npgsql;
using GALRIRIX.GARTARO.Common;
using GALRIRIX.GARTARO.Data;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;

namespace GALRIRIX.GARTARO.DBUpdate.ItemList 
{
    public class ItemListUpdate3190to3200
    {                
        readonly ILog _logger = LogManager.GetLogger(typeof(ItemListUpdate3190to3200));
                        
        public static void UpdateItemList3200(Version versionDB, IDbConnection oleDbConnection, IDbTransaction updateTrans)
        {
            // Version.Build is -1 when the version has only major and minor parts, so this runs
            // only for exactly 3.200 with no build number.
            if (versionDB.Major == 3 && versionDB.Minor == 200 && versionDB.Build < 0)
            {                
                var utl = new ItemListUpdate3190to3200();
                utl.Update(oleDbConnection, updateTrans);
            }
        }

        public void Update(IDbConnection connection, IDbTransaction updateTrans) 
        {
            _logger.InfoFormat("Start update item list verson {0}", "3.190.0 -- 3.200.0");
            FindPackagesWithAttachments(connection, updateTrans);
        }

        private void FindPackagesWithAttachments(IDbConnection connection, IDbTransaction updateTrans)
        {
            try {
                var manTable = GetAllManager(connection, updateTrans);
                var paths = new List<string>();
                // Собираем данные по управляющим, опирающиеся на поле filestorage
                foreach (var manRow in manTable.Manager) { 
                    // A null row yields an empty string, which Directory.Exists below treats as
                    // missing, so it contributes nothing.
                    paths.Add(ConstructPath(connection, updateTrans, manRow));
                }
                // Отбираем те пути, по которым есть директории
                var availablePaths = new List<string>();
                foreach (var sPath in paths) {
                    if(Directory.Exists(sPath)) {
                        // Only immediate subfolders are taken, and each one is treated as a single
                        // owner folder.
                        availablePaths.AddRange(Directory.GetDirectories(sPath));
                    }
                }                
                foreach (var ownerPath in availablePaths) {
                    var attachmentsDirPath = Path.Combine(ownerPath, "Фотографии");
                    if (Directory.Exists(attachmentsDirPath)) {
                        var guidDirs = Directory.GetDirectories(attachmentsDirPath);
                        foreach (var guidDir in guidDirs) {
                            // Считаем количество файлов в найденной директории с расширениями, отличными от bnd
                            var countAttachments = Directory.GetFiles(guidDir, "*.*", SearchOption.TopDirectoryOnly).Where(p => !p.EndsWith(".bnd")).Count();
                            if (countAttachments > 0) {
                                // Errors here are caught per folder, so one bad name or failed
                                // update does not stop the remaining folders.
                                try {
                                    var dirName = Path.GetFileName(guidDir);
                                    // A folder name that is not in a GUID format throws
                                    // FormatException, which is logged just below.
                                    var itemID = new Guid(dirName);
                                    SetHasFileToItemListTable(connection, updateTrans, itemID);
                                }                                
                                catch (ArgumentNullException e)
                                {
                                    _logger.Error("Входная строка равна null", e);
                                }
                                catch (FormatException e)
                                {
                                    _logger.Error("Входная строка имеет неверный формат", e);
                                }
                                catch (Exception e)
                                {
                                    // This also catches the BOException from
                                    // SetHasFileToItemListTable, so a failed update for one item
                                    // is only logged.
                                    _logger.Error(e);
                                }
                            }
                        }
                    }
                }
            }
            catch (ArgumentNullException e)
            {
                // For these two cases the same exception type is rethrown, so callers can still
                // tell them apart by type.
                throw new ArgumentNullException("Ошибка при обновлении данных таблицы конкурсной массы до версии 3.20, входная строка равна null", e);
            }
            catch (FormatException e)
            {
                throw new FormatException("Ошибка при обновлении данных таблицы конкурсной массы до версии 3.20, входная строка имеет неверный формат", e);
            }
            catch (Exception e)
            {
                throw new Exception("Ошибка при обновлении данных таблицы конкурсной массы до версии 3.20", e);
            }
        }                

        /// <summary>
		/// Получение списка управляющих
		/// </summary>
		private ManagerDS GetAllManager(IDbConnection connection, IDbTransaction updateTrans)
        {
            string sqlGetAll = @"SELECT * FROM Manager";
            try
			{
				using (var finCmd = connection.CreateCommand())
				{
					finCmd.CommandText = sqlGetAll;
					finCmd.Transaction = updateTrans;
					var finAdapter = connection.GetAdapter();
					// The adapter fills a source table named Table by default. Mapping it to
					// Manager makes Fill load the rows into the typed Manager table that
					// FindPackagesWithAttachments iterates.
					finAdapter.TableMappings.Add("Table", "Manager");
					finAdapter.SelectCommand = finCmd;
					var finDS = new ManagerDS();
					finAdapter.Fill(finDS);
                    return finDS;
				}
			}
			catch (Exception exception)
			{				
				throw new BOException("Произошла ошибка при получении списка управляющих", exception);
			}
        }

        private void SetHasFileToItemListTable(IDbConnection connection, IDbTransaction updateTrans, Guid itemID)
        {
            // An id with no matching row updates nothing and raises no error.
            var queryText = @"UPDATE ItemList SET has_pinned_file = @has_pinned_file WHERE item_id = @item_id";
			try
			{
				using (var command = connection.CreateCommand())
				{
					command.CommandText = queryText;
					command.Transaction = updateTrans;
					command.AddWithValue("@has_pinned_file", true);
					command.AddWithValue("@item_id", itemID);
					command.ExecuteNonQuery();
				}
			}
			catch(Exception e)
			{
				throw new BOException("Ошибка при обновлении признака о наличии прикрепленных файлов", e);
			}
        }

        private string ConstructPath(IDbConnection connection, IDbTransaction updateTrans, ManagerDS.ManagerRow manRow)
        {
            if (manRow == null) return String.Empty;
			if (!manRow.IsfilestorageNull() && !String.IsNullOrEmpty(manRow.filestorage))
			{
				// A configured filestorage value is combined with the root as it is, without the
				// character replacement applied to the built name below.
				return Path.Combine(Settings.Instance.AConnectedFMRoot, manRow.filestorage);
			}
            else
            {
                // Builds the default folder name from the prefix, the last name and the first
                // letters of the first and middle names. For last name Ab, first name Cd and
                // middle name Ef it becomes "Документы Ab CE".
                var dirName = new System.Text.StringBuilder();
                dirName.Append("Документы ");
                dirName.AppendFormat("{0} ", manRow.lastname);
                // A missing first or middle name is simply left out.
                if (!manRow.IsfirstnameNull() && !String.IsNullOrEmpty(manRow.firstname))
                    dirName.Append(manRow.firstname[0]);
                if(!manRow.IsmiddlenameNull() && !String.IsNullOrEmpty(manRow.middlename))
			    {
                    dirName.Append(manRow.middlename[0]);
				}
                // Characters not allowed in Windows file names are dropped or swapped. Guillemets
                // and double quotes are removed, backslash, slash and * become '-', <, >, | and :
                // become a space, and ? becomes '_'. Only the built name is changed, never the
                // root.
                dirName.Replace('«'.ToString(), "");
                dirName.Replace('»'.ToString(), "");
                dirName.Replace("\\", "-");
                dirName.Replace("/", "-");
                dirName.Replace("<", " ");
                dirName.Replace(">", " ");
                dirName.Replace("?", "_");
                dirName.Replace("\"", "");
                dirName.Replace("|", " ");
                dirName.Replace(":", " ");
                dirName.Replace("*", "-");
                // With no initials the name keeps a trailing space after the last name, so the
                // folder name ends in a space.
                return Path.Combine(Settings.Instance.AConnectedFMRoot, dirName.ToString());

            }
        }

    }
}
