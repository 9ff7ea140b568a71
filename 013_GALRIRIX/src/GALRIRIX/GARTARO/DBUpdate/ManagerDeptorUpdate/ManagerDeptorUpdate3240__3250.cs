/*
 * Fills the ManagerDeptor link table from ManagerProcedure, but only for a database at version
 * 3.250 that is not an enterprise installation. UpdateManagerDeptor2350 checks the version and the
 * edition. Update then builds one INSERT ... SELECT command, enlists it in the caller's
 * transaction and runs it between two log messages.
 */
using log4net;
using System;
using System.Data;
using System.Data.OleDb;
using System.Text;

namespace GALRIRIX.GARTARO.DBUpdate.ManagerDeptorUpdate
{
    public class ManagerDeptorUpdate3240__3250
    {

        private static ILog logger = log4net.LogManager.GetLogger(typeof(ManagerDeptorUpdate3240__3250));


        /// <summary>
        /// System.Version reports Build as -1 when the version had only major and minor parts, so
        /// Build &lt; 0 matches exactly "3.250" and not, for example, "3.250.1".
        /// </summary>
        public static void UpdateManagerDeptor2350(System.Version versionDB, IDbConnection conn, IDbTransaction updateTrans, bool isEnterprise)
        {
            if (!isEnterprise &&
               versionDB.Major == 3 &&
               versionDB.Minor == 250 &&
               versionDB.Build < 0)
            {
                var managerDeptorUpdate = new ManagerDeptorUpdate3240__3250();
                managerDeptorUpdate.Update(conn, updateTrans);
            }
        }

        public void Update(IDbConnection conn, IDbTransaction updateTrans)
        {
            logger.Info("Начало обновления связки Управляющий-должник, версии 3.240 -- 3.250.");

            using (var command = createManagerDeptorRowIfNotExists(conn))
            {
                // The command must join the caller's transaction before it executes. Nothing is
                // committed here, so the insert persists only if the caller commits.
                command.Transaction = updateTrans;
                command.ExecuteNonQuery();
            }

            logger.Info("Завершение обновления связки Управляющий-должник, версии 3.240 -- 3.250.");
        }

        private IDbCommand createManagerDeptorRowIfNotExists(IDbConnection conn)
        {
            var sqlScript = new StringBuilder();
            // The LEFT JOIN with the IS NULL test excludes every debtor that already has any
            // ManagerDeptor row. GROUP BY collapses repeated manager/debtor pairs, so a debtor
            // with three procedures under one manager gets one inserted row.
            sqlScript.Append("INSERT INTO ManagerDeptor (manager_id, deptor_id) ");
            sqlScript.Append("SELECT MP.manager_id, MP.deptor_id FROM ManagerProcedure MP ");
            sqlScript.Append("LEFT JOIN ManagerDeptor MD ");
            sqlScript.Append("ON MD.deptor_id = MP.deptor_id ");
            sqlScript.Append("WHERE MD.deptor_id IS NULL ");
            sqlScript.Append("GROUP BY MP.deptor_id, MP.manager_id");

            var oleDbCommand = conn.CreateCommand();
            oleDbCommand.CommandText = sqlScript.ToString();

            return oleDbCommand;
        }
    }
}
