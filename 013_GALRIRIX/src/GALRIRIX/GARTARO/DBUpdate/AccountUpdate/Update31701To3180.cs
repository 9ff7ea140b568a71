/*
 * Rewrites the is_outcome_on_procedure flag on account transactions of type 1 or 3, as a database
 * upgrade step for version 3.180. UpdateAccountTransaction3180 checks the version and then runs
 * Update. Update first reads the id and flag of each matching transaction and keeps only those
 * whose flag is true. It then runs one UPDATE per kept id, so every value written is true. All
 * commands use the transaction supplied by the caller.
 */
using System;
using log4net;
using GALRIRIX.GARTARO.Data;
using System.Data;
using System.Collections.Generic;

namespace GALRIRIX.GARTARO.DBUpdate.AccountUpdate
{
    public class Update31701To3180
    {
        private readonly ILog log = LogManager.GetLogger(typeof(Update31701To3180));

        public static void UpdateAccountTransaction3180(Version versionDB, IDbConnection oleDbConnection, IDbTransaction updateTrans)
        {
            // Runs only for version 3.180 given without a build part, since System.Version sets
            // Build to -1 in that case.
            if (versionDB.Major == 3 && versionDB.Minor == 180 && versionDB.Build < 0)
            {
                Update31701To3180 Updater = new Update31701To3180();
                Updater.Update(oleDbConnection, updateTrans);
            }
        }

        public void Update(IDbConnection conn, IDbTransaction updateTrans)
        {
            log.InfoFormat("Start update AccountTransaction verson {0}", "3.170.1 -- 3.180");
            UpdateAccTransOutcomeInProcIDs(conn, updateTrans);
        }

        private void UpdateAccTransOutcomeInProcIDs(IDbConnection connection, IDbTransaction transUpdate)
        {
            try
            {
                // The reader is fully read and closed before any UPDATE runs, so no reader is open
                // on the connection while the updates execute.
                Dictionary<Guid, bool> OutcInProcList = GetListOutcInProc(connection, transUpdate);
                foreach (Guid transID in OutcInProcList.Keys)
                {
                    UpdateAccTransOutcome(OutcInProcList[transID], transID, connection, transUpdate);
                }
            }
            catch (Exception e)
            {
                // Errors from the helper methods are already wrapped, so the caller sees this
                // exception with theirs as its inner exception.
                throw new Exception("Ошибка при обновлении записей о доходах и переносах денежных средств", e);
            }
        }

        private Dictionary<Guid, bool> GetListOutcInProc(IDbConnection connection, IDbTransaction transUpdate)
        {
            Dictionary<Guid, bool> DataTable = new Dictionary<Guid, bool>();
            using (IDbCommand cmdSELECT1 = connection.CreateCommand())
            {
                try
                {
                    cmdSELECT1.CommandText = "SELECT is_outcome_on_procedure, transaction_id FROM AccountTransaction WHERE transaction_type=1 OR transaction_type=3";
                    cmdSELECT1.Transaction = transUpdate;
                    using (IDataReader dr = cmdSELECT1.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            // A null flag makes this cast throw, and the catch below then wraps
                            // the exception.
                            bool is_outcome_in_procedure = (bool)dr["is_outcome_on_procedure"];
                            Guid transactionId = new Guid(dr["transaction_id"].ToString());
                            if (is_outcome_in_procedure)
                            {
                                // Only rows with a true flag are kept. A repeated transaction_id
                                // would make Add throw.
                                DataTable.Add(transactionId, is_outcome_in_procedure);
                            }
                        }
                    }
                }
                catch (Exception e)
                {
                    throw new Exception("Ошибка при получении записей о доходах и переносах денежных средств", e);
                }
            }

            return DataTable;
        }

        private void UpdateAccTransOutcome(bool value, Guid transactionId, IDbConnection connection, IDbTransaction transUpdate)
        {
            string queryText = "UPDATE AccountTransaction SET is_outcome_on_procedure = @is_outcome_on_procedure WHERE transaction_id = @transaction_id";
            try
            {
                IDbCommand cmdUPDATE1 = connection.CreateCommand();
                cmdUPDATE1.CommandText = queryText;
                cmdUPDATE1.Transaction = transUpdate;
                cmdUPDATE1.AddParameterWithValue("@is_outcome_on_procedure", value, DbType.Boolean);
                cmdUPDATE1.AddParameterWithValue("@transaction_id", transactionId, DbType.Guid);
                // One statement runs per transaction id, and the affected-row count is ignored.
                cmdUPDATE1.ExecuteNonQuery();
            }
            catch (Exception e)
            {
                throw new Exception("Ошибка при обновлении записей о доходах и переносах денежных средств", e);
            }
        }
    }
}
