/*
 * Rewrites every user's data_exchange_settings JSON to a fixed set of keys, as the step for a
 * database at version 3.190. UpdateDataExchangeOptions3190 checks the version and runs Update,
 * which calls UpdateAllUsers. That method first reads all UserList rows and builds a merged
 * dictionary per user. Only after the reader is closed does it issue one UPDATE per user, because
 * the connection holds no open reader while those commands run. All commands use the caller's
 * transaction, and nothing here catches exceptions.
 */
using log4net;
using System;
using System.Data;
using System.Collections.Generic;
using System.Web.Script.Serialization;

namespace GALRIRIX.GARTARO.DBUpdate.UserDataExchangeOptionsUpdate
{
    public class Update31801To31900
    {
        /// <summary>
        /// Supplies the default values and also the complete list of allowed keys. All values are
        /// stored as JSON strings, including the booleans and the interval.
        /// </summary>
        private const string DataExchangeOptionsJson = "{\"ShouldSaveClaims\":\"true\",\"SkipClaimsWithoutContactData\":\"true\",\"SendCourtDatesToGoogleCalendar\":\"false\",\"DownloadEfrsbMessage\":\"true\",\"AddEfirOutcomes\":\"true\",\"GetCourtDates\":\"true\",\"SaveCourtDocs\":\"true\",\"HaveSeenOffertsForm\":\"true\",\"IsUseBackground\":\"false\",\"IsUseBackgroundWithoutConflict\":\"true\",\"BackgroundWithoutConflictInterval\":\"3600\",\"IsUseBackgroundFull\":\"true\",\"BackgroundFullStartTime\":\"02:00\",\"BackgroundFullFinishTime\":\"04:00\",\"DeleteContentAfterSync\":\"false\",\"ContentSyncPath\":\"\"}";
        public static void UpdateDataExchangeOptions3190(Version versionDB, IDbConnection oleDbConnection, IDbTransaction updateTrans)
        {
            // The condition accepts only Major 3 and Minor 190 with Build unset, because
            // System.Version gives -1 when only two parts were given.
            if (versionDB.Major == 3 && versionDB.Minor == 190 && versionDB.Build < 0)
            {
                var update = new Update31801To31900();
                update.Update(oleDbConnection, updateTrans);
            }
        }

        private readonly ILog _log = LogManager.GetLogger(typeof(Update31801To31900));
        private readonly JavaScriptSerializer jsSerializer = new JavaScriptSerializer();

        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            _log.InfoFormat("Start update AccountTransaction verson {0}", "3.180.1 -- 3.190");
            UpdateAllUsers(connection, updateTrans);
        }

        private void UpdateAllUsers(IDbConnection connection, IDbTransaction transaction)
        {
            var result = new List<object>();

            using (var userListCmd = connection.CreateCommand())
            {
                userListCmd.CommandText = "SELECT * FROM UserList"; ;
                userListCmd.Transaction = transaction;

                using (var userListReader = userListCmd.ExecuteReader())
                {
                    while (userListReader.Read())
                    {
                        var template = DataExchangeOptionsJson;
                        // The template is deserialized again for each user, so every row gets its
                        // own dictionary rather than sharing one.
                        var templateDict = (IDictionary<string, object>) jsSerializer.DeserializeObject(template.ToString());

                        // A setting whose JSON is not an object, such as an array, fails this cast
                        // with an InvalidCastException.
                        var dictionary = (IDictionary<string, object>) jsSerializer.DeserializeObject(userListReader["data_exchange_settings"].ToString());

                        // A user whose settings deserialize to null is skipped and keeps its
                        // stored value unchanged.
                        if (dictionary == null) continue;

                        // Only keys that the template knows are copied, and the user's value keeps
                        // its own JSON type. For example, a user holding
                        // {"GetCourtDates":"false","Old":1} ends up with GetCourtDates "false",
                        // every other template default, and no Old key.
                        foreach (var item in dictionary)
                        {
                            if (templateDict.ContainsKey(item.Key))
                            {
                                templateDict[item.Key] = item.Value;
                            }
                        }

                        // The user id travels inside the dictionary until the write loop, which
                        // removes it before serializing.
                        templateDict.Add("user_id", userListReader["user_id"]);
                        result.Add(templateDict);
                    }
                }

            }

            foreach (var item in result)
            {
                var dict = (IDictionary<string, object>)item;
                var userid = dict["user_id"];
                dict.Remove("user_id");
                // The stored user_id must read as a GUID through ToString, otherwise the Guid
                // constructor throws and the transaction is left to the caller.
                Update(new Guid(userid.ToString()), jsSerializer.Serialize(dict), connection, transaction);
            }
        }

        private void Update(Guid userId, string json, IDbConnection connection, IDbTransaction transaction)
        {
            // Replaces the whole JSON column for one user with the merged settings.
            var sql = "UPDATE UserList SET data_exchange_settings = @json WHERE user_id = @user_id";
            var cmd = connection.CreateCommand();
            cmd.CommandText = sql;
            cmd.Transaction = transaction;
            AddParameter(cmd, "@json", DbType.String, json);
            AddParameter(cmd, "@user_id", DbType.Guid, userId);

            cmd.ExecuteNonQuery();
        }

        /// <summary>
        /// Sets DbType explicitly so that the string and the Guid are bound with the intended
        /// database types.
        /// </summary>
        private void AddParameter(IDbCommand cmd, string parameterName, DbType type, object value)
        {
            var param = cmd.CreateParameter();
            param.ParameterName = parameterName;
            param.DbType = type;
            param.Value = value;
            cmd.Parameters.Add(param);
        }
    }
}
