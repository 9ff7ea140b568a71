using System;
using System.Data;

namespace GALRIRIX.GARTARO.DBUpdate.AccountTransaction
{
    /// <summary>
    /// Update step of version 3.200: the balance is counted from confirmed money movements, so the
    /// movements entered before the flags existed count as confirmed.
    /// </summary>
    public class AccountTransactionUpdate3190to3200
    {
        public static void UpdateAccountTransaction3200(Version versionDB, IDbConnection conn, IDbTransaction updateTrans)
        {
            if (versionDB.Major == 3 && versionDB.Minor == 200 && versionDB.Build < 0)
                new AccountTransactionUpdate3190to3200().Update(conn, updateTrans);
        }

        public void Update(IDbConnection conn, IDbTransaction updateTrans)
        {
            DBUpdateSql.Execute(conn, updateTrans, "UPDATE AccountTransaction SET income_is_confirmed = @p0 WHERE income_is_confirmed IS NULL", true);
            DBUpdateSql.Execute(conn, updateTrans, "UPDATE AccountTransaction SET outcome_is_confirmed = @p0 WHERE outcome_is_confirmed IS NULL", true);
        }
    }

    /// <summary>
    /// Update step of version 3.210: every money movement gets its creation date, taken from its
    /// own date where it has none.
    /// </summary>
    public class AccountTransactionUpdate3200to3210
    {
        public static void UpdateAccountTransaction3210(Version versionDB, IDbConnection conn, IDbTransaction updateTrans)
        {
            if (versionDB.Major == 3 && versionDB.Minor == 210 && versionDB.Build < 0)
                new AccountTransactionUpdate3200to3210().Update(conn, updateTrans);
        }

        public void Update(IDbConnection conn, IDbTransaction updateTrans)
        {
            DBUpdateSql.Execute(conn, updateTrans, "UPDATE AccountTransaction SET date_created = transaction_date WHERE date_created IS NULL");
        }
    }
}
