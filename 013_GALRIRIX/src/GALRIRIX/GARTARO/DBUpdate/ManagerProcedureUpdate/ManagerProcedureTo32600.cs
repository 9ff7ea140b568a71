/*
 * Copies each procedure's continuation date from ManagerProcedure.procedure_continue into
 * procedure_continue_history_json, for a database at version 3.260. Update first reads every
 * non-null date into a dictionary keyed by manproc_id and lets the reader close. Only then does it
 * issue one parameterized UPDATE per entry, all inside the caller's transaction. Each stored
 * history is a JSON array holding one record with no court document date. Database errors in
 * either stage are rethrown as DBUpdateException.
 */
using Newtonsoft.Json;
using log4net;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace GALRIRIX.GARTARO.DBUpdate.ManagerProcedureUpdate
{
    public class ManagerProcedureTo32600
    {
        /// <summary>
        /// Dates are serialized as day.month.year text, so 5 March 2019 is stored as "05.03.2019".
        /// The time part has already been dropped when the dates are read.
        /// </summary>
        private readonly JsonSerializerSettings jsonSerializerSettings = new JsonSerializerSettings
        {
            DateFormatString = "dd.MM.yyyy"
        };

        /// <summary>
        /// Shape of one history entry. Its property names become the JSON keys, so renaming them
        /// changes the stored format.
        /// </summary>
        private class ProcedureContinueRecord
        {
            public DateTime? CourtDocDate { get; set; }

            public DateTime ProcedureContinueDate { get; set; }
        }

        private static ILog logger = log4net.LogManager.GetLogger(typeof(ManagerProcedureTo32600));

        public static void UpdateManagerProcedure32600(System.Version versionDb, IDbConnection conn, IDbTransaction updateTrans)
        {
            // Build < 0 means the version was given with only major and minor parts, so this runs
            // for exactly "3.260".
            if (versionDb.Major == 3 &&
               versionDb.Minor == 260 &&
               versionDb.Build < 0)
            {
                var procedureTo32600 = new ManagerProcedureTo32600();
                procedureTo32600.Update(conn, updateTrans);
            }
        }

        public void Update(IDbConnection conn, IDbTransaction updateTrans)
        {
            logger.Info("Перенос дат продления процедуры в данные об истории продления процедуры 3.25.0.1 - 3.26.0.0..");

            // All rows are collected before any UPDATE runs. This way the data reader is disposed
            // before the same connection executes further commands.
            var dictionary = GetProcedureDates(conn, updateTrans);

            foreach (Guid key in dictionary.Keys)
            {
                var procedureContinueDate = dictionary[key];
                UpdateProcedure(conn, updateTrans, key, procedureContinueDate);
            }

            logger.Info("..Даты продления процедур перенесены.");
        }

        private Dictionary<Guid, DateTime> GetProcedureDates(IDbConnection conn, IDbTransaction updateTrans)
        {
            var retVal = new Dictionary<Guid, DateTime>();

            var sqlText = new StringBuilder();
            sqlText.Append("SELECT manproc_id, procedure_continue ");
            sqlText.Append("FROM ManagerProcedure ");
            sqlText.Append("WHERE procedure_continue IS NOT NULL");

            try
            {
                using (var oleDbCommand = conn.CreateCommand())
                {
                    oleDbCommand.CommandText = sqlText.ToString();
                    oleDbCommand.Transaction = updateTrans;

                    using (var datareader = oleDbCommand.ExecuteReader())
                    {
                        while (datareader.Read())
                        {

                            var procedureId = datareader.GetGuid(0);
                            var procedureContinueDate = datareader.GetDateTime(1);
                            // Only the calendar date is kept, so 05.03.2019 14:30 becomes
                            // 05.03.2019 00:00.
                            procedureContinueDate = procedureContinueDate.Date;
                            // Add throws on a repeated manproc_id. The catch below turns that into
                            // DBUpdateException, which aborts the whole step.
                            retVal.Add(procedureId, procedureContinueDate);
                        }
                    }
                }
                return retVal;
            }
            catch (Exception ex)
            {
                throw new DBUpdateException("Произошла ошибка при загрузке списка процедур с датами продления.", ex);
            }
        }

        private void UpdateProcedure(IDbConnection conn, IDbTransaction updateTrans, Guid procedureId, DateTime procedureContinueDate)
        {
            // The new history replaces whatever procedure_continue_history_json held, and
            // procedure_continue itself is left unchanged. For 05.03.2019 the stored text is
            // [{"CourtDocDate":null,"ProcedureContinueDate":"05.03.2019"}], because Json.NET
            // writes null properties by default.
            var infoSet = new[]
            {
                new ProcedureContinueRecord
                {
                    CourtDocDate = null,
                    ProcedureContinueDate = procedureContinueDate
                }
            };

            var serializedJson = JsonConvert.SerializeObject(infoSet, jsonSerializerSettings);
            var sqlText = new StringBuilder();
            sqlText.Append("UPDATE ManagerProcedure ");
            sqlText.Append("SET procedure_continue_history_json = @procedure_continue_history_json ");
            sqlText.Append("WHERE manproc_id = @manproc_id");
            try
            {
                using (var oleDbCommand = conn.CreateCommand())
                {
                    oleDbCommand.CommandText = sqlText.ToString();
                    oleDbCommand.Transaction = updateTrans;

                    AddParam(oleDbCommand, "@procedure_continue_history_json", DbType.String, serializedJson);
                    AddParam(oleDbCommand, "@manproc_id", DbType.Guid, procedureId);
                    oleDbCommand.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DBUpdateException("Произошла ошибка при обновлении информации о дате продления процедуры.", ex);
            }
        }

        /// <summary>
        /// Sets only the generic DbType, with no OleDb date mapping. The two types used here are
        /// String and Guid.
        /// </summary>
        private void AddParam(IDbCommand cmd, string name, DbType type, object value)
        {
            var param = cmd.CreateParameter();
            param.ParameterName = name;
            param.DbType = type;
            param.Value = value;

            cmd.Parameters.Add(param);
        }
    }
}
