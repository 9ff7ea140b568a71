/*
 * Corrects the address of a court contact in an Access database for the step to 3.110. It finds
 * contacts by a fixed inn and ogrn pair, or by lastname compared after trimming and lower-casing.
 * For each one it runs an UPDATE that rewrites the postal index, address, region and city. The
 * UPDATE changes a row only while its four current values still equal the old ones, so a record
 * already edited by hand is left as it is. It opens, commits and rolls back its own transaction
 * instead of receiving one.
 */
using System;
using System.Data.OleDb;
using log4net;

namespace GALRIRIX.GARTARO.DBUpdate.ContactUpdate
{
    public class Update31002To3110
    {
        private readonly ILog _logger = LogManager.GetLogger(typeof (Update31002To3110));

        #region Properties

        /// <summary>
        /// The _old values are compared with TRIM(LCASE(column)), so they must stay lower-case and
        /// free of surrounding spaces, or no row will match.
        /// </summary>
        private string _oldIndex = "420014";
        private string _postIndex = "420107";
        private string _oldRegion1 = "татарстан респ.";
        private string _region1 = "Республика Татарстан";
        private string _oldCity = "г. казань";
        private string _city = "г. Казань";
        private string _oldAdress = "тер. кремль д. 0 корп. 1";
        private string _adress = "ул. Ново-Песочная, д.40";

        #endregion

        public void Update(OleDbConnection connection)
        {
            _logger.InfoFormat("Start update Contact version 3.100.2 -- 3.110");
            UpdateVersion31002To3110(connection);
            _logger.InfoFormat("End update Contact version 3.100.2 -- 3.110");
        }

         /// <summary>
        /// Обновление адреса АС
        /// </summary>
        private void UpdateVersion31002To3110(OleDbConnection connection)
        {
            // The lastname test ignores case and surrounding spaces through TRIM(LCASE(...)), and
            // either condition alone is enough to select a contact.
            string sql_select = "SELECT contact_id FROM Contact WHERE (inn='1654004534' AND ogrn='1031621010332') OR TRIM(LCASE(lastname)) = 'арбитражный суд республики татарстан'";
            using (var cmd = new OleDbCommand(sql_select, connection))
            {
                using (var reader = cmd.ExecuteReader())
                {
                    // Only the UPDATE commands are enlisted in this transaction; the select
                    // command runs outside it.
                    var transaction = connection.BeginTransaction();

                    try
                    {
                        if (reader != null)
                            while (reader.Read())
                            {
                                Guid contactId = new Guid(reader[0].ToString());
                                UppdateContact(contactId, connection, transaction);
                            }

                        // Commits once, after every selected contact has been processed, so the
                        // changes are kept together or not at all.
                        transaction.Commit();
                    }
                    catch (Exception ex)
                    {
                        // Any failure while reading or updating rolls back every update made so
                        // far, and then the error is rethrown.
                        transaction.Rollback();
                        throw new Exception("Ошибка при обновлении адреса АС респ. Татарстан", ex);
                    }
                }
            }
        }

        /// <summary>
        /// Обновление адреса АС
        /// </summary>
        private void UppdateContact(Guid id, OleDbConnection connection, OleDbTransaction transaction)
        {
            // The parameters below are added in the same order as their placeholders in this SQL,
            // because OleDb binds them by position and ignores the names.
            string sql = "UPDATE Contact SET post_index=@post_index, a_address=@a_address, region1=@region1, city=@city " +
                "WHERE contact_id=@contact_id AND TRIM(LCASE(post_index))=@post_index_old AND TRIM(LCASE(a_address))=@a_address_old " +
                "AND TRIM(LCASE(region1))=@region1_old AND TRIM(LCASE(city))=@city_old";

            try
            {
                // Создаем команду
                var cmd = new OleDbCommand(sql, connection, transaction);

                // Пробрасываем параметры
                cmd.Parameters.Add("@post_index", OleDbType.VarWChar);
                cmd.Parameters.Add("@a_address", OleDbType.VarWChar);
                cmd.Parameters.Add("@region1", OleDbType.VarWChar);
                cmd.Parameters.Add("@city", OleDbType.VarWChar);
                cmd.Parameters.Add("@contact_id", OleDbType.Guid);
                cmd.Parameters.Add("@post_index_old", OleDbType.VarWChar);
                cmd.Parameters.Add("@a_address_old", OleDbType.VarWChar);
                cmd.Parameters.Add("@region1_old", OleDbType.VarWChar);
                cmd.Parameters.Add("@city_old", OleDbType.VarWChar);

                // Устанавливаем значения
                cmd.Parameters["@post_index"].Value = _postIndex;
                cmd.Parameters["@a_address"].Value = _adress;
                cmd.Parameters["@region1"].Value = _region1;
                cmd.Parameters["@city"].Value = _city;
                cmd.Parameters["@contact_id"].Value = id;
                // Example: a contact whose post_index is stored as " 420014 " still matches,
                // because TRIM removes the spaces before the comparison.
                cmd.Parameters["@post_index_old"].Value = _oldIndex;
                cmd.Parameters["@a_address_old"].Value = _oldAdress;
                cmd.Parameters["@region1_old"].Value = _oldRegion1;
                cmd.Parameters["@city_old"].Value = _oldCity;

                // Выполняем команду
                cmd.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при обновлении контрагента", ex);
            }
        }
    }
}
