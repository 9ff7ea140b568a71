/*
 * Encrypts the stored service passwords of every manager with Util.EncriptString, for the update
 * from 3.97.2 to 3.98.0. Update loads all managers through ManagerBO. For each row, the four
 * password columns are encrypted in memory when they hold text. If at least one was encrypted, a
 * single UPDATE writes all four values to that manager's row. Errors are rethrown as a plain
 * Exception whose message names the step.
 */
using log4net;
using GALRIRIX.GARTARO.Common;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Data.BO;
using System;
using System.Data;

namespace GALRIRIX.GARTARO.DBUpdate.ManagerUpdate
{
    public class ManagerPasswordsUpdate
    {
        private readonly ILog _log = log4net.LogManager.GetLogger(typeof(ManagerPasswordsUpdate));

        public void Update(IDbConnection connection)
        {
            _log.InfoFormat("Шифруем пароли от сервисов  {0}--{1}", "3.97.2", "3.98.0");

            // The cast selects the IDbTransaction overload of GetAll for the null argument.
            var managerDs = ManagerBO.GetAll((IDbTransaction)null);

            foreach (var managerRow in managerDs.Manager)
            {
                UpdateEncryptedMananerPasswords(managerRow, connection);
            }            
        }

        /// <summary>
        /// Nothing here tells plaintext from already encrypted text, so every non-empty value is
        /// encrypted again each time this runs.
        /// </summary>
        private static void UpdateEncryptedMananerPasswords(ManagerDS.ManagerRow managerRow, IDbConnection connection)
        {
            try
            {
                bool wasUpdated = false;

                // Each of the four local values starts as string.Empty. It changes only when its
                // column is non-null and non-empty, and the row itself is updated in memory at the
                // same time.
                string efirPassword = string.Empty;
                if (!managerRow.Isefir_pswdNull() && !string.IsNullOrEmpty(managerRow.efir_pswd))
                {
                    efirPassword = Util.EncriptString(managerRow.efir_pswd);
                    managerRow.efir_pswd = efirPassword;
                    wasUpdated = true;
                }

                string analiticsPassword = string.Empty;
                if (!managerRow.Isanalitics_pswdNull() && !string.IsNullOrEmpty(managerRow.analitics_pswd))
                {
                    analiticsPassword = Util.EncriptString(managerRow.analitics_pswd);
                    managerRow.analitics_pswd = analiticsPassword;
                    wasUpdated = true;
                }               

                string arbitrPassword = string.Empty;
                if (!managerRow.Isarbitr_passNull() && !string.IsNullOrEmpty(managerRow.arbitr_pass))
                {
                    arbitrPassword = Util.EncriptString(managerRow.arbitr_pass);
                    managerRow.arbitr_pass = arbitrPassword;
                    wasUpdated = true;
                }

                string rsitPassword = string.Empty;
                if (!managerRow.Isrsit_passwordNull() && !string.IsNullOrEmpty(managerRow.rsit_password))
                {
                    rsitPassword = Util.EncriptString(managerRow.rsit_password);
                    managerRow.rsit_password = rsitPassword;
                    wasUpdated = true;
                }

                // All four columns are written together. For a manager with only efir_pswd set,
                // the UPDATE receives its encrypted text plus string.Empty, passed through
                // DBCommon.DBValue, for the other three columns, so their null or empty values are
                // rewritten as well.
                if (wasUpdated)
                    UpdatePasswordsIntoDB(managerRow.manager_id, efirPassword, analiticsPassword, arbitrPassword, rsitPassword, connection);
            }
            catch (Exception exception)
            {
                throw new Exception("Ошибка при шифровании паролей", exception);
            }
        }

        private static void UpdatePasswordsIntoDB(Guid managerId, string efirPassword, string analiticsPassword, string arbitrPassword, string rsitPassword, IDbConnection connection)
        {
            try
            {
                var command = connection.CreateCommand();

                command.CommandText = "UPDATE Manager SET efir_pswd=@new_efir_pswd, analitics_pswd=@new_analitics_pswd, arbitr_pass=@new_arbitr_pass, rsit_password=@new_rsit_password WHERE manager_id=@manager_id";

                // Parameters are added in the same order as their placeholders, which matters for
                // providers that bind by position, such as OleDb.
                command.AddWithValue("@new_efir_pswd", DBCommon.DBValue(efirPassword));
                command.AddWithValue("@new_analitics_pswd", DBCommon.DBValue(analiticsPassword));
                command.AddWithValue("@new_arbitr_pass", DBCommon.DBValue(arbitrPassword));
                command.AddWithValue("@new_rsit_password", DBCommon.DBValue(rsitPassword));
                command.AddWithValue("@manager_id", DBCommon.DBValue(managerId));
                command.ExecuteNonQuery();                
            }
            catch (Exception exception)
            {
                throw new Exception("Ошибка при обновлении паролей в БД", exception);
            }            
        }
    }
}
