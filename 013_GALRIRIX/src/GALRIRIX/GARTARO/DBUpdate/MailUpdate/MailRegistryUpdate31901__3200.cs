using System;
using System.Data;

namespace GALRIRIX.GARTARO.DBUpdate.MailUpdate
{
    /// <summary>
    /// Update step of version 3.200: a mail registry with no name is named after its number.
    /// </summary>
    public class MailRegistryUpdate31901__3200
    {
        public static void UpdateMailRegistry3200(Version versionDB, IDbConnection conn, IDbTransaction updateTrans)
        {
            if (versionDB.Major == 3 && versionDB.Minor == 200 && versionDB.Build < 0)
                new MailRegistryUpdate31901__3200().Update(conn, updateTrans);
        }

        public void Update(IDbConnection conn, IDbTransaction updateTrans)
        {
            DBUpdateSql.Execute(conn, updateTrans, "UPDATE MailRegistry SET registry_name = @p0 || registry_number WHERE (registry_name IS NULL OR registry_name = '') AND registry_number IS NOT NULL", "Реестр № ");
        }
    }
}
