/*
 * Sets has_pinned_file to true in DeptorsDebt for each debtor whose storage folder holds at least
 * one file other than .bnd files, as part of the 3.200 database update. UpdateDebtorDebt3200 loads
 * all managers with SelectManagers and maps each one to a storage folder with GetPathManager. It
 * then takes each subfolder of those folders, looks inside its "Фотографии" folder, and treats the
 * name of each folder found there as a DeptorsDebt ID. Each match is written by
 * UpdatePrimarykeyDeptorDebt within the caller's transaction. A failure with one debtor folder is
 * logged and skipped, while a failure reading managers or listing folders aborts the whole update.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using log4net;
using GALRIRIX.GARTARO.Common;
using GALRIRIX.GARTARO.Data;

namespace GALRIRIX.GARTARO.DBUpdate.DebtorDebt
{
    public class DebtorDebtUpdate3190to3200
    {
        private readonly ILog _log = LogManager.GetLogger(typeof(DebtorDebtUpdate3190to3200));

        public DebtorDebtUpdate3190to3200()
        {

        }

        /// <summary>
        /// Обновление карточки дебиторской задолженности до версии 3.200
        /// </summary>
        /// <param name="versionDB"></param>
        /// <param name="oleDbConnection"></param>
        /// <param name="updateTrans"></param>
        public static void UpdateDeptorDebt3200(System.Version versionDB, IDbConnection oleDbConnection, IDbTransaction updateTrans)
        {
            // System.Version reports an unset Build as -1, so this runs only when the version is
            // given as exactly "3.200" with two parts.
            if (versionDB.Major == 3 && versionDB.Minor == 200 && versionDB.Build < 0)
            {
                DebtorDebtUpdate3190to3200 up = new DebtorDebtUpdate3190to3200();
                up.Update(oleDbConnection, updateTrans);
            }
        }

        /// <summary>
        /// Обновление данных дебиторской задолженности
        /// </summary>
        /// <param name="connection"></param>
        /// <param name="updateTrans"></param>
        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            _log.InfoFormat("Start update debtor debt verson {0}", "3.190.0 -- 3.200.0");
            UpdateDebtorDebt3200(connection, updateTrans);
        }

        /// <summary>
        /// Обновление данных дебиторской задолженности
        /// </summary>
        /// <param name="connection"></param>
        /// <param name="updateTrans"></param>
        private void UpdateDebtorDebt3200(IDbConnection connection, IDbTransaction updateTrans)
        {
            try
            {
                // The whole Manager table is read into a typed dataset before any folder is
                // touched.
                ManagerDS managerDS = SelectManagers(connection, updateTrans);
                List<string> managerPathes = new List<string>();
                foreach (ManagerDS.ManagerRow item in managerDS.Manager)
                {
                    managerPathes.Add(GetPathManager(connection, updateTrans, item));
                }
                List<string> companyPathes = new List<string>();
                foreach (string item in managerPathes)
                {
                    // A manager whose folder does not exist adds nothing. GetDirectories returns
                    // the full paths of the direct subfolders only.
                    if (Directory.Exists(item))
                    {
                        companyPathes.AddRange(Directory.GetDirectories(item));
                    }
                }
                foreach (string item in companyPathes)
                {
                    // Only direct subfolders of "Фотографии" are treated as debtor folders.
                    string bankruptPath = Path.Combine(item, "Фотографии");

                    if (Directory.Exists(bankruptPath))
                    {
                        string[] deptorsPathes = Directory.GetDirectories(bankruptPath);
                        foreach (string deptorPath in deptorsPathes)
                        {
                            // Only top-level files count, and the suffix check is case-sensitive.
                            // A folder holding only "x.bnd" files is skipped, while a file such as
                            // "x.BND" or any other file marks the debtor.
                            if (Directory.GetFiles(deptorPath, "*.*", SearchOption.TopDirectoryOnly).Where(file => !file.EndsWith(".bnd")).Count() > 0)
                            {
                                Guid deptorId = Guid.Empty;

                                try
                                {
                                    // The folder's own name must parse as a Guid. Any other name
                                    // throws FormatException here, which is logged, and the loop
                                    // moves on to the next folder without touching the database.
                                    deptorId = new Guid(Path.GetFileName(deptorPath));

                                    // If no row has this ID the update changes nothing and no
                                    // error is raised, since the affected row count is not
                                    // checked.
                                    UpdatePrimarykeyDeptorDebt(connection, updateTrans, deptorId);
                                }
                                catch (ArgumentNullException ex)
                                {
                                    _log.Error("Входная строка равна null", ex);
                                }
                                catch (FormatException ex)
                                {
                                    _log.Error("Входная строка имеет неверный формат", ex);
                                }
                                catch (Exception ex)
                                {
                                    // Any other error for this debtor, including a BOException
                                    // from the update, is only logged, so one bad folder does not
                                    // stop the rest.
                                    _log.Error(ex);
                                }
                            }
                        }
                    }
                }
            }
            catch (ArgumentNullException ex)
            {
                // ArgumentNullException and FormatException raised outside the per-folder block
                // are rethrown as the same type, with this message and the original as inner
                // exception. Everything else, such as a BOException from SelectManagers or an IO
                // error while listing folders, is wrapped in a plain Exception below.
                throw new ArgumentNullException("Ошибка при обновлении данных деботорской задолженности до версии 3.20, входная строка равна null", ex);
            }
            catch (FormatException ex)
            {
                throw new FormatException("Ошибка при обновлении данных деботорской задолженности до версии 3.20, входная строка имеет неверный формат", ex);
            }
            catch (Exception ex)
            {
                throw new System.Exception("Ошибка при обновлении данных деботорской задолженности до версии 3.20", ex);
            }
        }

        private ManagerDS SelectManagers(IDbConnection connection, IDbTransaction updateTrans)
        {
            string procedure = "SELECT * FROM Manager";

            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = procedure;
                    command.Transaction = updateTrans;
                    IDbDataAdapter adapter = connection.GetAdapter();
                    // The mapping sends the result table that Fill names "Table" into the typed
                    // Manager table, so managerDS.Manager is populated rather than a new untyped
                    // table.
                    adapter.TableMappings.Add("Table", "Manager");
                    adapter.SelectCommand = command;

                    ManagerDS managerDS = new ManagerDS();

                    adapter.Fill(managerDS);
                    return managerDS;
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при получении списка управляющих", ex);
            }
        }

        private void UpdatePrimarykeyDeptorDebt(IDbConnection connection, IDbTransaction updateTrans, Guid deptorsDebtId)
        {
            // Only the flag is set; a row that is already true is simply written again.
            string procedure = "UPDATE DeptorsDebt SET has_pinned_file = @has_pinned_file WHERE ID = @id";

            try
            {
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = procedure;
                    command.Transaction = updateTrans;
                    command.AddWithValue("@has_pinned_file", true);
                    command.AddWithValue("@id", deptorsDebtId);

                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Ошибка при обновлении признака о наличии прикрепленных файлов", ex);
            }
        }

        /// <summary>
        /// Returns a null row as an empty string, which Directory.Exists rejects in the caller.
        /// With a non-empty filestorage the path is the root plus filestorage. Otherwise the folder
        /// name is "Документы ", the last name, a space and the first letters of the first and
        /// middle names. Example: lastname "Q/Z", firstname "Abc" and no middle name give
        /// "Документы Q-Z A".
        /// </summary>
        private string GetPathManager(IDbConnection connection, IDbTransaction updateTrans, ManagerDS.ManagerRow managerRow)
        {
            if (managerRow == null) return string.Empty;

            if (!managerRow.IsfilestorageNull() && !String.IsNullOrEmpty(managerRow.filestorage))
            {
                // Path.Combine returns filestorage alone when it is an absolute path, so the root
                // is used only for a relative value.
                return Path.Combine(Settings.Instance.AConnectedFMRoot, managerRow.filestorage);
            }

            StringBuilder builder = new StringBuilder();

            builder.Append("Документы ");
            builder.AppendFormat("{0} ", managerRow.lastname);
            // A null or empty firstname or middlename is skipped by the checks below.
            if (!managerRow.IsfirstnameNull() && !String.IsNullOrEmpty(managerRow.firstname))
            {
                builder.Append(managerRow.firstname[0]);
            }
            if (!managerRow.IsmiddlenameNull() && !String.IsNullOrEmpty(managerRow.middlename))
            {
                builder.Append(managerRow.middlename[0]);
            }

            // Guillemets and double quotes are removed, slashes and * become "-", ? becomes "_",
            // and < > | : become spaces. The replacements run over the whole built name, last name
            // included.
            builder.Replace('«'.ToString(), "");
            builder.Replace('»'.ToString(), "");
            builder.Replace("\\", "-");
            builder.Replace("/", "-");
            builder.Replace("<", " ");
            builder.Replace(">", " ");
            builder.Replace("?", "_");
            builder.Replace("\"", "");
            builder.Replace("|", " ");
            builder.Replace(":", " ");
            builder.Replace("*", "-");

            return Path.Combine(Settings.Instance.AConnectedFMRoot, builder.ToString());
        }
    }
}
