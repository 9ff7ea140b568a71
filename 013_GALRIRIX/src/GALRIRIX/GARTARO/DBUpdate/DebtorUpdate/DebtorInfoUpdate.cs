/*
 * Updates debtors of the category "Физическое лицо" for version 3.180: every such row is marked
 * employable, and every dependent in its JSON gets livingWageType set to "полный". Update loads
 * the rows into a DeptorDS, edits them in memory, and writes back through a data adapter only when
 * the dataset holds modified rows. Every command runs on the caller's connection and transaction.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Text;
using System.Web.Script.Serialization;
using GALRIRIX.GARTARO.Data;
using log4net;

namespace GALRIRIX.GARTARO.DBUpdate.DebtorUpdate
{
    /// <summary>
    /// Обновление информации о должнике (добавление нового параметра в json)
    /// </summary>
    public class DebtorInfoUpdate
    {
        private readonly ILog _log = LogManager.GetLogger(typeof (DebtorInfoUpdate));

        /// <summary>
        /// Обновление информации о должнике
        /// </summary>
        /// <param name="versionDB">версия обновляемой БД</param>
        /// <param name="oleDbConnection">Подключение к хранилищу данных</param>
        /// <param name="updateTrans">Транзакция</param>
        public static void UpdateDebtorInfo(Version versionDB, IDbConnection oleDbConnection,
            IDbTransaction updateTrans)
        {
            // Runs only for 3.180 given with two components, for which System.Version reports
            // Build as -1.
            if (versionDB.Major == 3 && versionDB.Minor == 180)
                if (versionDB.Build == -1)
                {
                    DebtorInfoUpdate us = new DebtorInfoUpdate();
                    us.Update(oleDbConnection, updateTrans);
                }
        }

        /// <summary>
        /// обновление информации
        /// </summary>
        /// <param name="conn">подключение</param>
        /// <param name="updateTrans">транзакция</param>
        public void Update(IDbConnection conn, IDbTransaction updateTrans)
        {
            DeptorDS deptorDs = LoadDeptors(conn, updateTrans);
            UpdateDeptorJsonInfo(deptorDs);
            // Skips the update round trip when nothing was loaded or no row changed.
            if (deptorDs.Deptor.Count > 0 && deptorDs.HasChanges(DataRowState.Modified))
            {
                SaveDeptorJsonInfo(deptorDs, conn, updateTrans);
            }       
        }

        #region private methods

        private DeptorDS LoadDeptors(IDbConnection oleDbConnection, IDbTransaction updateTrans)
        {
            StringBuilder select = new StringBuilder();
            select.Append("SELECT * FROM Deptor ");
            select.Append("WHERE category = @category");
            try
            {
                using (IDbCommand selectCommand = oleDbConnection.CreateCommand())
                {
                    selectCommand.Transaction = updateTrans;
                    selectCommand.CommandText = select.ToString();
                    selectCommand.AddWithValue("@category", "Физическое лицо");
                    IDbDataAdapter adapter = oleDbConnection.GetAdapter();
                    adapter.SelectCommand = selectCommand;
                    // Maps the adapter's default result table name to Deptor so Fill loads the
                    // typed Deptor table of the dataset.
                    adapter.TableMappings.Add("Table", "Deptor");
                    DeptorDS deptorDs = new DeptorDS();
                    adapter.Fill(deptorDs);
                    return deptorDs;
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при получении должников", ex);
            }
        }

        private void UpdateDeptorJsonInfo(DeptorDS deptorDs)
        {
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            foreach (DeptorDS.DeptorRow row in deptorDs.Deptor)
            {
                // Set for every loaded row, including rows with no JSON.
                row.is_employable = true;

                if (!row.IsjsonNull())
                {
                    string json = row.json;
                    // JavaScriptSerializer turns JSON objects into Dictionary<string, object> and
                    // arrays into ArrayList, which the casts below depend on.
                    var data = serializer.Deserialize<Dictionary<string, object>>(json);
                    if (data != null)
                    {
                        if (data.ContainsKey("dependents"))
                        {
                            ArrayList dependents = (ArrayList)data["dependents"];
                            foreach (Dictionary<string, object> dependent in dependents)
                            {
                                // Overwrites any existing value, so every dependent ends up with
                                // полный whatever it held before.
                                dependent["livingWageType"] = "полный";
                            }
                            data["dependents"] = dependents;
                            // A row gets new JSON only when its document has a dependents key.
                            row.json = serializer.Serialize(data);
                        }
                    }
                }
            }
        }

        private void SaveDeptorJsonInfo(DeptorDS deptorDs, IDbConnection conn, IDbTransaction updateTrans)
        {
            string update = "UPDATE Deptor SET is_employable = @is_employable, json = @json WHERE deptor_id = @deptor_id";
            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = update;
                    cmd.AddParameterWithoutValue("@is_employable", DbType.Boolean, 0, "is_employable");
                    cmd.AddParameterWithoutValue("@json", DbType.String, 0, "json");
                    cmd.AddParameterWithoutValue("@deptor_id", DbType.Guid, 0, "deptor_id");
                    cmd.Transaction = updateTrans;
                    IDbDataAdapter adapter = conn.GetAdapter();
                    adapter.TableMappings.Add("Table", "Deptor");
                    adapter.UpdateCommand = cmd;
                    // Runs the UPDATE for each Deptor row left modified by UpdateDeptorJsonInfo,
                    // within the shared transaction.
                    adapter.Update(deptorDs);
                }
            }
            catch (Exception exception)
            {
                // Any failure during the adapter update is rethrown as BOException carrying the
                // original exception.
                throw new BOException("Произошла ошибка при обновлении данных о должнике", exception);
            }
        }
        #endregion
    }
}
