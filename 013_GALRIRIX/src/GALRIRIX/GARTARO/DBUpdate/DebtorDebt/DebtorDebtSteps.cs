using System;
using System.Collections.Generic;
using System.Data;

namespace GALRIRIX.GARTARO.DBUpdate.DebtorDebt
{
    /// <summary>
    /// Update step of version 3.230: the sums exacted and repaid of a receivable start at zero
    /// where they were never entered.
    /// </summary>
    public class DeptorsDebtTo32300
    {
        private readonly IDbConnection _conn;
        private readonly IDbTransaction _tr;

        public DeptorsDebtTo32300(IDbConnection conn, IDbTransaction tr)
        {
            _conn = conn;
            _tr = tr;
        }

        public static void UpdateDebtorsDebt32300(Version versionDB, IDbConnection conn, IDbTransaction updateTrans)
        {
            if (versionDB.Major == 3 && versionDB.Minor == 230 && versionDB.Build < 0)
                new DeptorsDebtTo32300(conn, updateTrans).Update();
        }

        public void Update()
        {
            DBUpdateSql.Execute(_conn, _tr, "UPDATE DeptorsDebt SET sum_exacted = COALESCE(sum_exacted, @p0), sum_repaid_debtor = COALESCE(sum_repaid_debtor, @p0) " +
                "WHERE sum_exacted IS NULL OR sum_repaid_debtor IS NULL", 0.0);
        }
    }

    /// <summary>
    /// Check of version 3.260.1: a receivable whose sum to exact exceeds the debt is to be checked
    /// by the user; the step names the procedures that hold one.
    /// </summary>
    public class DebtorsDebtExactWarningTo32601
    {
        public static void CheckDebtorDebtExactSums32601(Version versionDB, IDbConnection conn, IDbTransaction updateTrans)
        {
            if (versionDB.Major == 3 && versionDB.Minor == 260 && versionDB.Build == 1)
            {
                var names = new List<string>(new DebtorsDebtExactWarningTo32601().GetWarningManagerProcedureNames(conn, updateTrans));
                if (names.Count > 0)
                    Console.WriteLine("ВНИМАНИЕ: Проверьте суммы взыскания дебиторской задолженности в разделе \"Конкурсная масса\" по следующим процедурам:" + Environment.NewLine + " - " + string.Join("," + Environment.NewLine + " - ", names));
            }
        }

        /// <returns>"debtor (procedure)" of each procedure with such a receivable, in name order.</returns>
        public IEnumerable<string> GetWarningManagerProcedureNames(IDbConnection conn, IDbTransaction updateTrans)
        {
            DataTable table = DBUpdateSql.Select(conn, updateTrans,
                "SELECT DISTINCT D.name, P.shortname FROM DeptorsDebt DD JOIN ManagerProcedure MP ON MP.manproc_id = DD.manproc_id " +
                "JOIN Deptor D ON D.deptor_id = MP.deptor_id LEFT JOIN ProcedureList P ON P.procedure_id = MP.procedure_id " +
                "WHERE DD.ExactSumm > DD.Summ ORDER BY D.name, P.shortname");
            foreach (DataRow row in table.Rows)
                yield return row.IsNull(1) ? Convert.ToString(row[0]) : $"{row[0]} ({row[1]})";
        }
    }
}
