/*
 * Replaces NULL with 0 in the ExactSumm, sum_debited, sum_exacted and sum_repaid_debtor columns of
 * every DeptorsDebt row, for the 3.220 database update. Update stores the connection and
 * transaction in fields. The private UpdateDeptorDebt overloads then load the whole table into a
 * typed DeptorsDebtDS, set the NULL amounts on the in-memory rows, and send the changes back
 * through a data adapter whose UpdateCommand comes from CreateUpdateCommand. The fields must be
 * set first, because the adapter and command helpers read conn and trans rather than their
 * parameters.
 */
using System;
using System.Text;
using System.Linq;
using log4net;
using System.Data;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Data.BO;
using GALRIRIX.GARTARO.Common;

namespace GALRIRIX.GARTARO.DBUpdate.DebtorDebt
{
    public class DebtorDebtUpdate32104to3220
    {
        private readonly ILog log = LogManager.GetLogger(typeof(DebtorDebtUpdate32104to3220));

        private IDbConnection conn;
        private IDbTransaction trans;

        public DebtorDebtUpdate32104to3220()
        {
                
        }

        /// <summary>
        /// Обновление карточки дебиторской задолженности до версии 3.220
        /// </summary>
        /// <param name="versionDB"></param>
        /// <param name="oleDbConnection"></param>
        /// <param name="updateTrans"></param>
        public static void UpdateDeptorDebt3220(System.Version versionDB, IDbConnection oleDbConnection, IDbTransaction updateTrans)
        {
            // System.Version reports an unset Build as -1, so only a version written as exactly
            // "3.220" runs this step.
            if (versionDB.Major == 3 && versionDB.Minor == 220 && versionDB.Build < 0)
            {
                DebtorDebtUpdate32104to3220 up = new DebtorDebtUpdate32104to3220();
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
            log.InfoFormat("Обновление дебиторской задолженности. Версия {0}", "3.210.4-- 3.220");
            conn = connection;
            trans = updateTrans;
            UpdateDeptorDebt(connection, updateTrans);
        }

        /// <summary>
        /// Обновление
        /// </summary>
        /// <param name="connection"></param>
        /// <param name="updateTrans"></param>
        private void UpdateDeptorDebt(IDbConnection connection, IDbTransaction updateTrans)
        {
            try
            {
                StringBuilder procedure = new StringBuilder();
                procedure.Append("SELECT * ");
                procedure.Append("FROM DeptorsDebt");

                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = procedure.ToString();
                    command.Transaction = trans;

                    IDbDataAdapter adapter = conn.GetAdapter();
                    adapter.SelectCommand = command;

                    DeptorsDebtDS ds = new DeptorsDebtDS();
                    // The "Table" mapping directs Fill into the typed DeptorsDebt table rather
                    // than a new untyped one.
                    adapter.TableMappings.Add("Table", "DeptorsDebt");
                    adapter.Fill(ds);

                    // Example: a row with ExactSumm NULL and the other three sums set has only
                    // ExactSumm changed to 0 and becomes Modified. A row with no NULL amounts
                    // stays Unchanged and produces no UPDATE.
                    foreach (DeptorsDebtDS.DeptorsDebtRow item in ds.DeptorsDebt)
                    {
                        if (item.IsExactSummNull()) item.ExactSumm = 0;
                        if (item.Issum_debitedNull()) item.sum_debited = 0;
                        if (item.Issum_exactedNull()) item.sum_exacted = 0;
                        if (item.Issum_repaid_debtorNull()) item.sum_repaid_debtor = 0;
                    }

                    UpdateDeptorDebt(ds);
                }
            }
            catch (Exception ex)
            {
                throw new System.Exception("Ошибка при обновлении данных деботорской задолженности до версии 3.22", ex);
            }
        }

        /// <summary>
        /// A fresh adapter is used for writing, and its "Table" mapping lets Update(ds) find the
        /// DeptorsDebt table. Setting only an UpdateCommand is enough because rows are only
        /// modified here, never added or deleted.
        /// </summary>
        private void UpdateDeptorDebt(DeptorsDebtDS ds)
        {
            try
            {
                IDbDataAdapter adapter = conn.GetAdapter();
                adapter.TableMappings.Add("Table", "DeptorsDebt");

                adapter.UpdateCommand = CreateUpdateCommand();
                adapter.UpdateCommand.Transaction = trans;
                // The adapter runs UpdateCommand once per Modified row. A failure on any row
                // throws and is wrapped as BOException, and again as Exception by the caller.
                adapter.Update(ds);
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при обновлении дебиторской задолженности", ex);
            }
        }

        private IDbCommand CreateUpdateCommand()
        {
            IDbCommand command = conn.CreateCommand();

            // All four amounts are written back for each changed row, keyed by ID, with values
            // taken from the row when the adapter runs the command. The parameters are added in
            // the order they appear in the SQL, which matters for providers that bind by position.
            command.CommandText = "UPDATE DeptorsDebt SET ExactSumm = @ExactSumm, sum_debited = @sum_debited,  sum_exacted = @sum_exacted, sum_repaid_debtor = @sum_repaid_debtor WHERE ID = @ID";
            command.AddParameterWithoutValue("@ExactSumm", DbType.Currency, 0, "ExactSumm");
            command.AddParameterWithoutValue("@sum_debited", DbType.Currency, 0, "sum_debited");
            command.AddParameterWithoutValue("@sum_exacted", DbType.Currency, 0, "sum_exacted");
            command.AddParameterWithoutValue("@sum_repaid_debtor", DbType.Currency, 0, "sum_repaid_debtor");
            command.AddParameterWithoutValue("@ID", DbType.Guid, 0, "ID");

            return command;
        }
    }
}
