using System;
using System.Data;

namespace GALRIRIX.GARTARO.DBUpdate.DeptorAccountUpdate
{
    /// <summary>
    /// Update step of version 3.130: removes the bank accounts of debtors in the archive, those
    /// whose procedures are all closed, when no money movement refers to the account.
    /// </summary>
    public class DeptorAccountUpdate
    {
        public static void UpdateDeptorAccount3130(Version versionDB, IDbConnection conn, IDbTransaction updateTrans)
        {
            if (versionDB.Major == 3 && versionDB.Minor == 130 && versionDB.Build < 0)
                new DeptorAccountUpdate().Update(conn, updateTrans);
        }

        public void Update(IDbConnection conn, IDbTransaction updateTrans)
        {
            DBUpdateSql.Execute(conn, updateTrans,
                "DELETE FROM DeptorAccount WHERE deptor_id IN (SELECT deptor_id FROM ManagerProcedure GROUP BY deptor_id HAVING bool_and(COALESCE(closed, false))) " +
                "AND deptor_account_id NOT IN (SELECT deptor_account_id FROM AccountTransaction WHERE deptor_account_id IS NOT NULL)");
        }
    }

    /// <summary>
    /// Update step of version 3.130.2: money movements no longer point at inactive debtor
    /// accounts.
    /// </summary>
    public class DeptorAccountUpdate31301To31302
    {
        public static void UpdateDeptorAccount3132(Version versionDB, IDbConnection conn, IDbTransaction updateTrans)
        {
            if (versionDB.Major == 3 && versionDB.Minor == 130 && versionDB.Build == 2)
                new DeptorAccountUpdate31301To31302().Update(conn, updateTrans);
        }

        public void Update(IDbConnection conn, IDbTransaction updateTrans)
        {
            DBUpdateSql.Execute(conn, updateTrans,
                "UPDATE AccountTransaction SET deptor_account_id = NULL WHERE deptor_account_id IN (SELECT deptor_account_id FROM DeptorAccount WHERE is_active = @p0)", false);
        }
    }

    /// <summary>
    /// Update step of version 3.210.0: finds the procedures whose money moved over debtor accounts
    /// with no bank, so the user can check those accounts.
    /// </summary>
    public class DebtorAccountUpdate3210to32100
    {
        public static void UpdateDebtorAccount32100(Version versionDB, IDbConnection conn, IDbTransaction updateTrans, System.ComponentModel.BackgroundWorker bgw, int curProgress)
        {
            if (versionDB.Major == 3 && versionDB.Minor == 210 && versionDB.Build == 0)
            {
                string result = new DebtorAccountUpdate3210to32100().Update(conn, updateTrans);
                if (result != string.Empty)
                    bgw?.ReportProgress(curProgress, Environment.NewLine + "Внимание!" + Environment.NewLine + Environment.NewLine + "Были обнаружены движения денежных средств по счетам, где не указан банк. Пожалуйста, проверьте параметры счетов должников по следующим процедурам: " + Environment.NewLine + Environment.NewLine + result);
            }
        }

        /// <returns>The debtors' names of those procedures, one a line; empty when there are none.</returns>
        public string Update(IDbConnection conn, IDbTransaction updateTrans)
        {
            DataTable table = DBUpdateSql.Select(conn, updateTrans,
                "SELECT DISTINCT D.name FROM AccountTransaction T JOIN DeptorAccount A ON A.deptor_account_id = T.deptor_account_id " +
                "JOIN Account AC ON AC.account_id = T.account_id JOIN ManagerProcedure MP ON MP.manproc_id = AC.manproc_id " +
                "JOIN Deptor D ON D.deptor_id = MP.deptor_id WHERE A.account_contact_id IS NULL ORDER BY D.name");
            var names = new System.Collections.Generic.List<string>();
            foreach (DataRow row in table.Rows)
                names.Add(Convert.ToString(row[0]));
            return string.Join(Environment.NewLine, names);
        }
    }
}
