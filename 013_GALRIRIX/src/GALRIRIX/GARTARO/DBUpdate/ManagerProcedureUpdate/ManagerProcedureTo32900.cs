/*
 * Fills in either the technical close date or the last switch date of each procedure in
 * ManagerProcedure, for a database at version 3.290. The value comes from the newest entry in Logs
 * for that procedure. The constructor keeps the connection and transaction in fields, and every
 * command uses them. Update first reads all procedures with their latest log date into a list. For
 * each one it then writes that date to gartaro_procedure_close_date when the procedure is closed,
 * or to gartaro_procedure_switch_date otherwise. Failures are rethrown as DBUpdateException with a
 * message naming the step.
 */
using GALRIRIX.GARTARO.Data;
using log4net;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Text;

namespace GALRIRIX.GARTARO.DBUpdate.ManagerProcedureUpdate
{
    /// <summary>
    /// Помощник обновления таблицы ManagerProcedure, до версии 3.29.0.0
    /// </summary>
    public class ManagerProcedureTo32900
    {
        /// <summary>
        /// One result row: the procedure id, whether the procedure is closed, and the newest
        /// Logs.date_change for it.
        /// </summary>
        private class ProcedureSwitchInfo
        {
            public Guid ManProcId { get; set; }
            public bool Closed { get; set; }
            public DateTime DateChanged { get; set; }
        }

        /// <summary>
        /// Shared by every command below. All reads and writes go through the same transaction, and
        /// nothing in this class commits.
        /// </summary>
        private IDbConnection _connection;

        private IDbTransaction _updateTransaction;

        private ILog _log = log4net.LogManager.GetLogger(typeof(ManagerProcedureTo32900));

        public ManagerProcedureTo32900(IDbConnection conn, IDbTransaction updateTrans)
        {
            _connection = conn;
            _updateTransaction = updateTrans;
        }

        public static void UpdateManagerProcedureTo3290(Version versionDB, IDbConnection conn, IDbTransaction updateTrans)
        {
            // Build < 0 matches a version given as exactly "3.290", because System.Version returns
            // -1 for an unset build.
            if (versionDB.Major == 3 &&
                versionDB.Minor == 290 &&
                versionDB.Build < 0)
            {
                var managerProcedureTo32900 = new ManagerProcedureTo32900(conn, updateTrans);
                managerProcedureTo32900.Update();
            }
        }

        /// <summary>
        /// Операция обновления таблицы ManagerProcedure.
        /// </summary>
        public void Update()
        {
            _log.Info("Начало обновления технической даты закрытия процедуры и даты последнего переключения на процедуру 3.280.1 -- 3.290.");

            // The list is fully built before any update begins, so the reader is closed by the
            // time the UPDATE commands run on the same connection.
            var gettingDateInfos = GetManagerProceduresDatesInfos();

            foreach (var gettingDateInfo in gettingDateInfos)
            {
                // Exactly one of the two date columns is written per procedure, and the other
                // keeps its current value.
                if (gettingDateInfo.Closed)
                {
                    SetCloseDate(gettingDateInfo.ManProcId, gettingDateInfo.DateChanged);
                }
                else
                {
                    SetSwitchDate(gettingDateInfo.ManProcId, gettingDateInfo.DateChanged);
                }
            }

            _log.Info("Окончание обновления технической даты закрытия процедуры и даты последнего переключения на процедуру 3.280.1 -- 3.290.");
        }

        /// <summary>
        /// Получение информации о технической дате закрытия и последнем переключении на процедуру.
        /// </summary>
        private IEnumerable<ProcedureSwitchInfo> GetManagerProceduresDatesInfos()
        {
            List<ProcedureSwitchInfo> retVal = new List<ProcedureSwitchInfo>();
            var sb = new StringBuilder();
            // The INNER JOIN drops procedures that have no Logs rows, so they get no date at all.
            // A procedure with log dates 01.02 and 10.02 gets 10.02 through MAX.
            sb.Append("SELECT MP.manproc_id, MP.closed, LSUB.date_change ");
            sb.Append("FROM ManagerProcedure MP ");
            sb.Append("INNER JOIN ( ");
            sb.Append("  SELECT manproc_id, MAX(date_change) as date_change FROM Logs ");
            sb.Append("  GROUP BY manproc_id ");
            sb.Append(") LSUB ");
            sb.Append("ON LSUB.manproc_id = MP.manproc_id");
            try
            {
                var strSql = sb.ToString();

                var command = _connection.CreateCommand();
                command.CommandText = strSql;
                command.Transaction = _updateTransaction;

                using (command)
                {
                    using (var dataReader = command.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            // GetDataRow maps fields by column name, so changing the SELECT column
                            // order does not break the mapping.
                            var gettingDateInfo = GetDataRow(dataReader);
                            retVal.Add(gettingDateInfo);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                throw new DBUpdateException("Произошла ошибка при получении дат последних изменений по процедурам, во время обновления до 3.29.0.0.", ex);
            }
            return retVal;
        }

        /// <summary>
        /// Columns are matched by name and unrecognized ones are ignored. An absent column leaves
        /// its property at the default: Guid.Empty, false or DateTime.MinValue.
        /// </summary>
        private ProcedureSwitchInfo GetDataRow(IDataReader datareader)
        {
            var retVal = new ProcedureSwitchInfo();
            for (int i = 0; i < datareader.FieldCount; i++)
            {
                switch (datareader.GetName(i))
                {
                    case "manproc_id":
                        retVal.ManProcId = datareader.GetGuid(i);
                        break;
                    case "closed":
                        // GetBoolean throws on a database null. The caller's catch reports that as
                        // DBUpdateException.
                        retVal.Closed = datareader.GetBoolean(i);
                        break;
                    case "date_change":
                        retVal.DateChanged = datareader.GetDateTime(i);
                        break;
                }
            }
            return retVal;
        }

        /// <summary>
        /// Сохранения информации о последнем переключении процедуры на АУ АМС
        /// </summary>
        /// <param name="manProcId">Идентификатор процедуры</param>
        /// <param name="switchDateTime">Дата переключения процедуры на АУ АМС.</param>
        private void SetSwitchDate(Guid manProcId, DateTime switchDateTime)
        {
            var sb = new StringBuilder();
            sb.Append("UPDATE ManagerProcedure ");
            sb.Append("SET gartaro_procedure_switch_date = @gartaro_procedure_switch_date ");
            sb.Append("WHERE manproc_id = @manproc_id");
            try
            {
                var strSql = sb.ToString();

                var command = _connection.CreateCommand();
                command.CommandText = strSql;
                command.Transaction = _updateTransaction;

                // AddParam reads the _connection field to choose the OleDb date mapping, so the
                // constructor must have set it before any update runs.
                AddParam(command, "@gartaro_procedure_switch_date", DbType.DateTime, switchDateTime);
                AddParam(command, "@manproc_id", DbType.Guid, manProcId);

                using (command)
                {
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DBUpdateException("Произошла ошибка при сохранении даты последнего переключения на процедуру, при обновлении базы данных до 3.29.0.0.", ex);
            }
        }

        /// <summary>
        /// Сохранения информации о технической дате закрытия процедуры в ПАУ.
        /// </summary>
        /// <param name="manProcId">Идентификатор процедуры</param>
        /// <param name="closeDateTime">Дата технического закрытия процедуры</param>
        private void SetCloseDate(Guid manProcId, DateTime closeDateTime)
        {
            var sb = new StringBuilder();
            sb.Append("UPDATE ManagerProcedure ");
            sb.Append("SET gartaro_procedure_close_date = @gartaro_procedure_close_date ");
            sb.Append("WHERE manproc_id = @manproc_id");
            try
            {
                var strSql = sb.ToString();

                var command = _connection.CreateCommand();
                command.CommandText = strSql;
                command.Transaction = _updateTransaction;

                AddParam(command, "@gartaro_procedure_close_date", DbType.DateTime, closeDateTime);
                AddParam(command, "@manproc_id", DbType.Guid, manProcId);

                using (command)
                {
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DBUpdateException("Произошла ошибка при сохранении технической даты закрытия процедуры в ПАУ, при обновлении базы данных до 3.29.0.0.", ex);
            }
        }

        /// <summary>
        /// Builds one parameter through SetParamType, so that on OleDb a DateTime value gets the
        /// provider-specific date type.
        /// </summary>
        private void AddParam(IDbCommand cmd, string name, DbType type, object value)
        {
            IDbDataParameter param = cmd.CreateParameter();
            param.ParameterName = name;
            SetParamType(_connection, param, type);
            param.Value = value;
            cmd.Parameters.Add(param);
        }

        private void SetParamType(IDbConnection conn, IDbDataParameter param, DbType type)
        {
            // On OleDb, DbType.DateTime maps to OleDbType.DBTimeStamp. Setting OleDbType.Date
            // instead sends an OLE Automation date. Other providers and other types keep the plain
            // DbType.
            if (IsOleDbConnection(conn) && type == DbType.DateTime)
            {
                // The cast succeeds only because an OleDb connection creates OleDbParameter
                // instances.
                OleDbParameter olParam = (OleDbParameter)(System.Object)param;
                olParam.OleDbType = System.Data.OleDb.OleDbType.Date;
            }
            else
            {
                param.DbType = type;
            }
        }

        /// <summary>
        /// The is test checks the runtime type, so only an OleDbConnection or a subclass of it
        /// counts.
        /// </summary>
        private bool IsOleDbConnection(IDbConnection conn)
        {
            return conn is OleDbConnection;
        }
    }
}
