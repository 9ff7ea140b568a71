/*
 * Replaces one old address of a court contact during the database step to 3.140. It selects the
 * contact whose id comes from Util.ConvertLongToGuid(68), together with any contact whose lastname
 * equals either of two spellings. It collects each row whose trimmed address equals the old
 * address. After the reader is closed, each collected contact gets the new address through its own
 * UPDATE on the caller's connection and transaction, which this class never commits.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using log4net;
using GALRIRIX.GARTARO.Data;

using GALRIRIX.GARTARO.Common;

namespace GALRIRIX.GARTARO.DBUpdate.ContactUpdate
{
    public class CourtUpdate31303To3140
    {
        private readonly ILog m_logger = LogManager.GetLogger(typeof(CourtUpdate31303To3140));
       
        /// <summary>
        /// Runs only for version 3.140 with no build part, since System.Version gives Build as -1
        /// when it is unset; "3.140.0" is skipped.
        /// </summary>
        public static void UpdateCourtAddress(Version versionDB, IDbConnection oleDbConnection, IDbTransaction updateTrans)
        {
            if ((versionDB.Major == 3 ) && (versionDB.Minor == 140) && versionDB.Build < 0)
            {
                CourtUpdate31303To3140 upd = new CourtUpdate31303To3140();
                upd.Update(oleDbConnection, updateTrans);
            }
        }

        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            this.m_logger.InfoFormat("Start update court verson {0}", "3.130.3 -- 3.140");
            UpdateCourtAddress(connection, updateTrans);
        }

        /// <summary>
        /// Works in two phases, first reading and collecting and then updating, so no UPDATE is
        /// issued while the reader is open.
        /// </summary>
        private void UpdateCourtAddress(IDbConnection connection, IDbTransaction transaction)
        {
            var updatedCourtAddressDictionary = new Dictionary<Guid, string>();

            using (IDbCommand selectCommand = connection.CreateCommand())
            {
                // The id condition and the two lastname conditions are joined by OR, so a row that
                // matches several of them is still returned only once.
                string commandText = "SELECT a_address, contact_id " +
                                     " FROM Contact" +
                                     " WHERE contact_id=@contact_id " +
                                     "OR lastname='Арбитражный суд города Санкт-Петербурга и Ленинградской области' " +
                                     "OR lastname='АРБИТРАЖНЫЙ СУД ГОРОДА САНКТ -ПЕТЕРБУРГА И ЛЕНИНГРАДСКОЙ ОБЛАСТИ'";

                selectCommand.CommandText = commandText;
                selectCommand.Transaction = transaction;
                selectCommand.AddWithValue("@contact_id", Util.ConvertLongToGuid(68));

                IDataReader reader = null;
                try
                {
                    using (reader = selectCommand.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // A NULL address reads as an empty string through DBNull.ToString.
                            // That never equals the old address, so such rows are left unchanged.
                            string currentCourtAddress = reader[0].ToString();
                            var currentCourtId = new Guid(reader[1].ToString());

                            // Only leading and trailing spaces are ignored; otherwise the
                            // comparison is exact and case-sensitive.
                            if (currentCourtAddress.Trim() == "проспект Суворовский д. 50/52")
                            {
                                string newCourtAddress = "ул. Смольного, д. 6";
                                updatedCourtAddressDictionary.Add(currentCourtId, newCourtAddress);
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Closes the reader if it is still open before the error is wrapped in
                    // BOException.
                    if (reader != null && !reader.IsClosed)
                        reader.Close();

                    throw new BOException("Ошибка при чтении адреса арбитражного суда", ex);
                }
            }

            try
            {
                // A failure in any UPDATE stops the loop and is rethrown as a plain Exception.
                // Earlier updates stay pending in the caller's transaction, which decides whether
                // to roll them back or keep them.
                foreach (var id in updatedCourtAddressDictionary.Keys)
                {
                    this.UpdateCourtAddressInDatabase(updatedCourtAddressDictionary[id], id, connection, transaction);
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при обновлении арбитражного суда", ex);
            }
        }

        /// <summary>
        /// Sets a_address for one contact, using a new command per call that is bound to the given
        /// transaction.
        /// </summary>
        private void UpdateCourtAddressInDatabase(string courtAddress, Guid courtId, IDbConnection connection, IDbTransaction transaction)
        {
            string sql = "UPDATE Contact SET a_address = @a_address WHERE contact_id = @contact_id";
            try
            {
                using (var updateCmd = connection.CreateCommand())
                {
                    updateCmd.Transaction = transaction;
                    updateCmd.CommandText = sql;
                    updateCmd.AddWithValue("@a_address", courtAddress);
                    updateCmd.AddWithValue("@contact_id", courtId);
                    updateCmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при обновлении адреса арбитражного суда", ex);
            }
        }
    }
}
