/*
 * Adjusts the DebtStatus and sum_debited columns of every DeptorsDebt row for the 3.250 database
 * update. Update stores the connection and transaction in fields, and the whole table is then
 * loaded into a typed DeptorsDebtDS. Each row's status or debited sum is recalculated in memory,
 * and the changes are written back through a data adapter using the UpdateCommand from
 * CreateUpdateCommand. The fields must be set before the private overloads run, because the
 * adapter and command helpers read conn and trans.
 */
using System;
using System.Text;
using log4net;
using GALRIRIX.GARTARO.Data;
using GARTARO.Domain.DebtorDebt;
using System.Data;
using GALRIRIX.GARTARO.Data.BO;

namespace GALRIRIX.GARTARO.DBUpdate.DebtorDebt
{
    public class DeptorsDebt3240To3250
    {
        private readonly ILog log = LogManager.GetLogger(typeof(DeptorsDebt3240To3250));

        private IDbConnection conn;
        private IDbTransaction trans;

        public DeptorsDebt3240To3250()
        {

        }

        /// <summary>
        /// Обновление карточки дебиторской задолженности до версии 3.250
        /// </summary>
        /// <param name="versionDB"></param>
        /// <param name="oleDbConnection"></param>
        /// <param name="updateTrans"></param>
        public static void UpdateDeptorDebt3250(System.Version versionDB, IDbConnection oleDbConnection, IDbTransaction updateTrans)
        {
            // System.Version reports an unset Build as -1, so only a version written as exactly
            // "3.250" runs this step.
            if (versionDB.Major == 3 && versionDB.Minor == 250 && versionDB.Build < 0)
            {
                DeptorsDebt3240To3250 up = new DeptorsDebt3240To3250();
                up.Update(oleDbConnection, updateTrans);
            }
        }

        /// <summary>
        /// Обновление статуса списано в дебиторской задолженности
        /// </summary>
        /// <param name="connection"></param>
        /// <param name="updateTrans"></param>
        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            log.InfoFormat("Обновление статуса списано в дебиторской задолженности Версия {0}", "3.240-- 3.250");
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

                    // Example: a row in status 2 with sum_debited 0 and Summ 5000 gets sum_debited
                    // 5000 and keeps status 2. With a current sum of 0, a row with sum_debited 300
                    // becomes Written. A row with sum_debited 300 and a current sum of 120 becomes
                    // New, and so does a row with sum_debited 0.
                    foreach (DeptorsDebtDS.DeptorsDebtRow item in ds.DeptorsDebt)
                    {
                        // A row in status 2 that already has a positive sum_debited falls through
                        // to the else branch and is reclassified like any other row.
                        if (item.DebtStatus == 2 && item.sum_debited <= 0)
                        {
                            item.sum_debited = item.Summ;
                        }
                        else
                        {
                            // The current sum comes from DeptorDebtsBO.GetCurrentSumm on the row
                            // as it stands. The comparison with 0 is exact, so any nonzero
                            // remainder, however small, leaves the row New.
                            double current = DeptorDebtsBO.GetCurrentSumm(item);
                            // A NULL sum_debited counts as not debited, so such a row becomes New.
                            if (!item.Issum_debitedNull() && item.sum_debited > 0 && current == 0d)
                            {
                                item.DebtStatus = (byte)DebtStatus.Written;
                            }
                            else
                            {
                                item.DebtStatus = (byte)DebtStatus.New;
                            }
                        }
                    }

                    UpdateDeptorDebt(ds);
                }
            }
            catch (Exception ex)
            {
                throw new System.Exception("Ошибка при обновлении статуса списано в деботорской задолженности до версии 3.25", ex);
            }
        }

        private void UpdateDeptorDebt(DeptorsDebtDS ds)
        {
            try
            {
                IDbDataAdapter adapter = conn.GetAdapter();
                // A fresh adapter is used for writing, and its "Table" mapping lets Update(ds)
                // find the DeptorsDebt table. Only an UpdateCommand is needed because rows are
                // only modified.
                adapter.TableMappings.Add("Table", "DeptorsDebt");

                adapter.UpdateCommand = CreateUpdateCommand();
                adapter.UpdateCommand.Transaction = trans;
                // Runs UpdateCommand for each Modified row inside the transaction. Any failure is
                // wrapped as BOException, and again as Exception by the caller.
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

            // Only DebtStatus and sum_debited are written back, keyed by ID. The parameter order
            // follows the SQL, which matters for providers that bind by position.
            command.CommandText = "UPDATE DeptorsDebt SET DebtStatus = @DebtStatus, sum_debited = @sum_debited WHERE ID = @ID";
            command.AddParameterWithoutValue("@DebtStatus", DbType.Currency, 0, "DebtStatus");
            command.AddParameterWithoutValue("@sum_debited", DbType.Currency, 0, "sum_debited");
            command.AddParameterWithoutValue("@ID", DbType.Guid, 0, "ID");

            return command;
        }
    }
}
