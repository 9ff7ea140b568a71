/*
 * Rewrites the wording of measures stored as JSON in ManagerProcedure.measure for three procedure
 * types, for a database at version 4.300. For each type it loads the matching rows into a DataSet
 * and deserializes each row's measure array into MeasureInfo objects. It replaces known ВидМеры
 * phrases with new ones and writes the array back into the row only when something changed. A
 * DataAdapter then saves the changed rows, with UPDATE parameters bound to row columns by
 * SourceColumn. The passes run in the order Реализация, Гражданин, Банкротство, and each saves its
 * changes before the next one loads.
 */
using log4net;
using Newtonsoft.Json;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Domain.Procedures;
using GALRIRIX.GARTARO.Model.Procedures;
using Npgsql;
using NpgsqlTypes;
using System;
using System.Data;
using System.Data.OleDb;


namespace GALRIRIX.GARTARO.DBUpdate.ManagerProcedureUpdate
{
    public class ManagerProcedureTo43000
    {
        private static ILog logger = log4net.LogManager.GetLogger(typeof(ManagerProcedureTo43000));
        /// <summary>
        /// Connection for every adapter and command in this class, set once by the constructor.
        /// </summary>
        private readonly IDbConnection _conn;

        public ManagerProcedureTo43000(IDbConnection conn)
        {
            _conn = conn;
        }
        public static void UpdateManagerProcedureTo43000(Version versionDB, IDbConnection conn, IDbTransaction updateTrans)
        {
            // Build < 0 means a version given as exactly "4.300".
            if (versionDB.Major == 4 &&
                versionDB.Minor == 300 &&
                versionDB.Build < 0)
            {
                var managerProcedureTo43000 = new ManagerProcedureTo43000(conn);
                managerProcedureTo43000.Update(managerProcedureTo43000._conn, updateTrans);
            }
        }
        public void Update(IDbConnection conn, IDbTransaction updateTrans)
        {
            logger.Info("Начало обновления формулировок мер для процедур физиков 4.200.2 -- 4.300");

            // Each call loads, edits and saves one procedure type through updateTrans before the
            // next type is read.
            UpdateProcedureTypeReality(updateTrans);
            UpdateProcedureTypeGraj(updateTrans);
            UpdateProcedureTypeBankrot(updateTrans);
        }

        private void UpdateProcedureTypeReality(IDbTransaction updateTrans)
        {

            // Loads every ManagerProcedure row of this procedure type, with manager, debtor and
            // procedure-list columns joined in.
            DataSet ds = getProcedureDataSet(ProcedureType.Реализация.GetGuid());

            foreach (DataRow dr in ds.Tables[0].Rows)
            {
                // Rows whose measure is a database null or an empty string are skipped and stay
                // Unchanged.
                if (!dr.IsNull("measure"))
                {
                    if (!string.IsNullOrEmpty(dr["measure"] as string))
                    {
                        try
                        {
                            // The measure text must be a JSON array of MeasureInfo. A malformed
                            // value throws, which aborts this pass before any row of this type is
                            // saved.
                            var measureJson = JsonConvert.DeserializeObject<MeasureInfo[]>(dr["measure"] as string);

                            bool hasChanges = false;

                            foreach (var item in measureJson)
                            {
                                // Only an exact match of the whole phrase is replaced. Any other
                                // value, including one that differs only in spacing or case, falls
                                // through to the default branch.
                                switch (item.ВидМеры)
                                {
                                    case "Совершение должником сделок с имуществом с письменного согласия ФУ":
                                        hasChanges = true;
                                        item.ВидМеры = "Совершение должником сделок с имуществом с письменного согласия ФУ или по решению АС";
                                        break;
                                    case "Требования, предъявляемые в АС, о признании недействительности сделок":
                                        hasChanges = true;
                                        item.ВидМеры = "Заявления о признании недействительными сделок";
                                        break;
                                    case "Участие ФУ в качестве третьего лица, на стороне должника":
                                        hasChanges = true;
                                        item.ВидМеры = "Иные меры";                                        
                                        break;
                                    default:
                                        break;
                                }
                            }

                            // Assigning the column marks the row Modified, and that state is what
                            // updateProcedure selects. If only the second of three measures
                            // matches, the whole array is reserialized with that one phrase
                            // changed, using default Json.NET settings.
                            if (hasChanges)
                                dr["measure"] = JsonConvert.SerializeObject(measureJson);
                        }
                        catch (Exception ex)
                        {
                            throw new DBUpdateException("Произошла ошибка при замене формулировок мер для процедуры РД", ex);
                        }
                    }

                }

            }

            updateProcedure(ds, updateTrans);
        }

        private void UpdateProcedureTypeGraj(IDbTransaction updateTrans)
        {

            // Same flow as the Реализация pass, but with a two-phrase mapping that the Банкротство
            // pass also uses.
            DataSet ds = getProcedureDataSet(ProcedureType.Гражданин.GetGuid());

            foreach (DataRow dr in ds.Tables[0].Rows)
            {
                if (!dr.IsNull("measure"))
                {
                    if (!string.IsNullOrEmpty(dr["measure"] as string))
                    {
                        try
                        {

                            var measureJson = JsonConvert.DeserializeObject<MeasureInfo[]>(dr["measure"] as string);

                            bool hasChanges = false;

                            foreach (var item in measureJson)
                            {
                                switch (item.ВидМеры)
                                {
                                    case "Требования, предъявляемые в АС, о признании недействительности сделок":
                                        hasChanges = true;
                                        item.ВидМеры = "Заявления о признании недействительными сделок";
                                        break;
                                    case "Ведение в судах дел по имуществу гражданина":
                                        hasChanges = true;
                                        item.ВидМеры = "Заявления об истребовании имущества должника из чужого незаконного владения";
                                        break;
                                    default:
                                        break;
                                }
                            }

                            if (hasChanges)
                                dr["measure"] = JsonConvert.SerializeObject(measureJson);
                        }
                        catch (Exception ex)
                        {
                            throw new DBUpdateException("Произошла ошибка при замене формулировок мер для процедуры РД", ex);
                        }
                    }

                }
            }

            updateProcedure(ds, updateTrans);
        }

        private void UpdateProcedureTypeBankrot(IDbTransaction updateTrans)
        {

            // Applies the same replacements as UpdateProcedureTypeGraj, to the Банкротство
            // procedure type.
            DataSet ds = getProcedureDataSet(ProcedureType.Банкротство.GetGuid());

            foreach (DataRow dr in ds.Tables[0].Rows)
            {
                if (!dr.IsNull("measure"))
                {
                    if (!string.IsNullOrEmpty(dr["measure"] as string))
                    {
                        try
                        {

                            var measureJson = JsonConvert.DeserializeObject<MeasureInfo[]>(dr["measure"] as string);

                            bool hasChanges = false;

                            foreach (var item in measureJson)
                            {
                                switch (item.ВидМеры)
                                {
                                    case "Требования, предъявляемые в АС, о признании недействительности сделок":
                                        hasChanges = true;
                                        item.ВидМеры = "Заявления о признании недействительными сделок";
                                        break;
                                    case "Ведение в судах дел по имуществу гражданина":
                                        hasChanges = true;
                                        item.ВидМеры = "Заявления об истребовании имущества должника из чужого незаконного владения";
                                        break;
                                    default:
                                        break;
                                }
                            }

                            if (hasChanges)
                                dr["measure"] = JsonConvert.SerializeObject(measureJson);
                        }
                        catch (Exception ex)
                        {
                            throw new DBUpdateException("Произошла ошибка при замене формулировок мер для процедуры РД", ex);
                        }
                    }

                }
            }

            updateProcedure(ds, updateTrans);
        }

        private DataSet getProcedureDataSet(Guid procedureId)
        {
            // The implicit inner joins keep only procedures whose manager, debtor and
            // procedure-list rows all exist. The extra aliased columns are loaded, but the save
            // writes only measure and, in one mode, manager_id.
            const string CommandText = "SELECT MP.*, M.firstname as m_firstname, M.lastname as m_lastname, M.middlename as m_middlename, P.name as p_name, P.readablename as p_readablename, P.shortname as p_shortname, P.parent_id as p_parent_id, D.name as d_name " +
            "FROM ManagerProcedure as MP, Manager as M, Deptor as D, ProcedureList as P " +
            "WHERE M.manager_id = MP.manager_id AND MP.procedure_id=@procedure_id AND P.procedure_id = MP.procedure_id AND D.deptor_id = MP.deptor_id AND MP.procedure_id = @procedure_id";


            try
            {
                IDbDataAdapter oleDbDataAdapter = DBUpdateFactory.GetAdapter(_conn);
                DataSet dataSetManager = new DataSet();
                oleDbDataAdapter.SelectCommand = DBUpdateFactory.CreateDbCommand(CommandText, _conn);

                AddParam(oleDbDataAdapter.SelectCommand, "@procedure_id", DbType.Guid, procedureId);
                // Fill creates one table, which the callers read as Tables[0]. Its rows start
                // Unchanged, so only later edits are saved.
                oleDbDataAdapter.Fill(dataSetManager);

                return dataSetManager;
            }
            catch (Exception ex)
            {
                throw new DBUpdateException("Ошибка при получении процедуры", ex);
            }

        }


        /// <summary>
        /// Writes back only rows marked Modified. If there are none, GetChanges returns null and
        /// the method returns without touching the database. A transaction from the caller is used
        /// and left open; otherwise a ReadCommitted transaction is started and committed here.
        /// </summary>
        private void updateProcedure(DataSet dataSetManager, IDbTransaction transaction = null)
        {
            IDbTransaction updateTransaction = null;
            DataSet dataSet = dataSetManager.GetChanges(DataRowState.Modified);
            if (dataSet == null) return;
            try
            {
                IDbDataAdapter dbDataAdapter = DBUpdateFactory.GetAdapter(_conn);

                string update = "UPDATE ManagerProcedure SET measure=@measure";
                // In Pro Plus mode, rows are matched by procedure and debtor, and manager_id is
                // also overwritten from the row. Otherwise manager_id is part of the match and is
                // not changed.
                if (Common.Common.g_IsProPlus)
                    update += ", manager_id=@manager_id WHERE (procedure_id=@procedure_id AND deptor_id=@deptor_id)";
                else
                    update += " WHERE (manager_id=@manager_id AND procedure_id=@procedure_id AND deptor_id=@deptor_id)";

                if (transaction == null)
                    updateTransaction = _conn.BeginTransaction(IsolationLevel.ReadCommitted);
                else
                    updateTransaction = transaction;

                dbDataAdapter.UpdateCommand = DBUpdateFactory.CreateDbCommand(update, _conn);
                AddParameteres(dbDataAdapter.UpdateCommand);
                dbDataAdapter.UpdateCommand.Transaction = updateTransaction;


                // The adapter runs UpdateCommand once per modified row, filling each parameter
                // from the column named by its SourceColumn.
                dbDataAdapter.Update(dataSet);

                if (transaction == null)
                    updateTransaction.Commit();
            }
            catch (Exception ex)
            {
                // The rollback also runs when the transaction came from the caller, so a failure
                // here undoes the caller's earlier work in that transaction.
                if (updateTransaction != null)
                    updateTransaction.Rollback();

                throw new DBUpdateException("Ошибка при обновлении процедуры", ex);
            }
        }

        /// <summary>
        /// These four parameters carry no values. The adapter takes measure, manager_id,
        /// procedure_id and deptor_id from each row being saved.
        /// </summary>
        private void AddParameteres(IDbCommand command)
        {
            AddParameterWithoutValue(command, "@measure", DbType.String, 0, "measure");
            AddParameterWithoutValue(command, "@manager_id", DbType.Guid, 0, "manager_id");
            AddParameterWithoutValue(command, "@procedure_id", DbType.Guid, 0, "procedure_id");
            AddParameterWithoutValue(command, "@deptor_id", DbType.Guid, 0, "deptor_id");
        }

        /// <summary>
        /// Binds a parameter to a DataRow column by name instead of setting a value, so it can
        /// serve as an adapter command parameter.
        /// </summary>
        public void AddParameterWithoutValue(IDbCommand command, string parameterName, DbType dbType, int size, string sourceColumn)
        {

            IDbDataParameter parameter = command.CreateParameter();
            parameter.ParameterName = parameterName;
            parameter.Size = size;
            SetParamType(parameter, dbType);
            parameter.SourceColumn = sourceColumn;
            command.Parameters.Add(parameter);
        }
        private void SetParamType(IDataParameter parameter, DbType type)
        {
            // Unlike the later overload, this one takes the provider from the global
            // DB.g_Connection, not from the command's connection. An OleDb DateTime becomes
            // OleDbType.Date, and a PostgreSQL Currency becomes Numeric with the precision and
            // scale set below.
            if (GALRIRIX.GARTARO.Data.DB.GetConnectionType(GALRIRIX.GARTARO.Data.DB.g_Connection) == DB.DBConnectionType.OleDb && type == System.Data.DbType.DateTime)
            {
                OleDbParameter olParam = (OleDbParameter)(System.Object)parameter;
                olParam.OleDbType = OleDbType.Date;
            }


            else if (GALRIRIX.GARTARO.Data.DB.GetConnectionType(GALRIRIX.GARTARO.Data.DB.g_Connection) == DB.DBConnectionType.PostgreSQL && type == System.Data.DbType.Currency)
            {
                NpgsqlParameter npParam = (NpgsqlParameter)(System.Object)parameter;
                npParam.NpgsqlDbType = NpgsqlDbType.Numeric;
                npParam.Precision = 4; // Суммарное кол-во цифр
                npParam.Scale = 19; // Кол-во цифр после запятой
            }
            else
            {
                parameter.DbType = type;
            }

        }

        private void AddParam(IDbCommand cmd, string name, DbType type, object value)
        {
            var param = cmd.CreateParameter();
            param.ParameterName = name;
            SetParamType(cmd.Connection, param, type);
            param.Value = value;

            cmd.Parameters.Add(param);
        }

        /// <summary>
        /// Same rule as in ManagerProcedureTo32900: on OleDb, DateTime is sent as OleDbType.Date
        /// instead of the default DBTimeStamp.
        /// </summary>
        private void SetParamType(IDbConnection conn, IDbDataParameter param, DbType type)
        {
            if (IsOleDbConnection(conn) && type == DbType.DateTime)
            {
                OleDbParameter olParam = (OleDbParameter)(System.Object)param;
                olParam.OleDbType = System.Data.OleDb.OleDbType.Date;
            }
            else
            {
                param.DbType = type;
            }
        }

        private bool IsOleDbConnection(IDbConnection conn)
        {
            return conn is OleDbConnection;
        }


    }
}
