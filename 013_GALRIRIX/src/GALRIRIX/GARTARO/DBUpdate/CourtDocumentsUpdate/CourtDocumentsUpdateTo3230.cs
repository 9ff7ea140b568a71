/*
 * Rewrites every non-null file_path in CourtDocuments so that the AFMRoot setting is removed from
 * it, leaving paths relative to that root. The static entry point runs the update only when the
 * database version is exactly 3.230 with no build part. Every UPDATE runs in the caller's
 * transaction. Rows are handled one at a time, and the first failure is wrapped in BOException and
 * stops the loop, so any earlier row updates are left to the caller's transaction.
 */
using System;
using System.Data;
using System.Text;
using log4net;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Data.BO;

namespace GALRIRIX.GARTARO.DBUpdate.CourtDocumentsUpdate
{
    public class CourtDocumentsUpdateTo3230
    {
        ILog _logger = LogManager.GetLogger(typeof(CourtDocumentsUpdateTo3230));

        public static void UpdateCourtDocuments3230(System.Version versionDB, IDbConnection oleDbConnection, IDbTransaction updateTrans)
        {
            // System.Version reports Build as -1 when only major and minor were given, so this
            // matches 3.230 but not 3.230.0 or 3.230.1.
            if (versionDB.Major == 3 && versionDB.Minor == 230 && versionDB.Build < 0)
            {
                var courtDoc = new CourtDocumentsUpdateTo3230();
                courtDoc.Update(oleDbConnection, updateTrans);
            }
        }

        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            this.UpdateCourtDocuments(connection, updateTrans);
        }

        private void UpdateCourtDocuments(IDbConnection connection, IDbTransaction updateTrans)
        {
            _logger.InfoFormat("Начало обновления путей до судебных актов в таблице CourtDocuments версия 3.220.2 -- 3.230");
            CourtDocumentsDS courtDocDs = CourtDocumentsBO.GetAll();
            foreach (CourtDocumentsDS.CourtDocumentsRow courtDocRow in courtDocDs.CourtDocuments)
            {
                try
                {
                    string courtDocPath = string.Empty;
                    if (!courtDocRow.Isfile_pathNull())
                    {
                        // Replace removes every occurrence of the root, not only a leading one.
                        // Example: with AFMRoot "R:\Files", the path "R:\Files\P1\act.pdf" becomes
                        // "\P1\act.pdf". A path that does not contain the root is written back
                        // unchanged.
                        courtDocPath = courtDocRow.file_path.Replace(Common.Settings.Instance.AFMRoot, "");

                        StringBuilder strSQLcourt = new StringBuilder();
                        strSQLcourt.Append("UPDATE CourtDocuments ");
                        strSQLcourt.Append("SET file_path = @file_path WHERE id=@id");
                        IDbCommand commandcourt = connection.CreateCommand();
                        commandcourt.CommandText = strSQLcourt.ToString();
                        commandcourt.Transaction = updateTrans;
                        // The new path is passed as a typed parameter, so quotes or other special
                        // characters in it need no escaping in the SQL text.
                        AddParameter(commandcourt, "@file_path", System.Data.DbType.String, courtDocPath);
                        AddParameter(commandcourt, "@id", System.Data.DbType.Guid, courtDocRow.id);
                        commandcourt.ExecuteNonQuery();                      
                    }
                }
                catch (System.Exception ex)
                {
                    throw new BOException("Произошла ошибка при обновлении путей до судебных актов и процедур", ex);
                }
            }
            _logger.InfoFormat("Закончили обновление таблицы CourtDocuments версии 3.220.2 -- 3.230");
        }

        /// <summary>
        /// The parameter is created from the command itself, so it matches the provider of whatever
        /// IDbConnection was passed in.
        /// </summary>
        private void AddParameter(IDbCommand cmd, string paramName, DbType paramType, object paramValue)
        {
            IDbDataParameter dbParam = cmd.CreateParameter();
            dbParam.ParameterName = paramName;
            dbParam.DbType = paramType;
            dbParam.Value = paramValue;
            cmd.Parameters.Add(dbParam);
        }
    }
}
