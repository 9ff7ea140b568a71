using System;
using System.Data;

namespace GALRIRIX.GARTARO.DBUpdate.AccountUpdate
{
    /// <summary>
    /// Update step of version 3.210: each procedure with accounts and no main account gets its
    /// first account (by name) as the main one.
    /// </summary>
    public class AccountUpdate32001to32100
    {
        public static void UpdateAccount32100(Version versionDB, IDbConnection conn, IDbTransaction updateTrans)
        {
            if (versionDB.Major == 3 && versionDB.Minor == 210 && versionDB.Build < 0)
                new AccountUpdate32001to32100().Update(conn, updateTrans);
        }

        public void Update(IDbConnection conn, IDbTransaction updateTrans)
        {
            DBUpdateSql.Execute(conn, updateTrans,
                "UPDATE Account SET is_main = @p0 WHERE account_id IN (SELECT DISTINCT ON (manproc_id) account_id FROM Account A " +
                "WHERE NOT EXISTS (SELECT 1 FROM Account M WHERE M.manproc_id = A.manproc_id AND M.is_main) ORDER BY manproc_id, account_name, account_id)", true);
        }
    }
}
