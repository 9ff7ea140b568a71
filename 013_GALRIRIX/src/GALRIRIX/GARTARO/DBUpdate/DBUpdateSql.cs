/*
 * Runs the SQL of the update steps on a given connection and transaction, and adds parameters to
 * commands. Execute and Select both build their command through Create, which binds each argument
 * by its position to @p0, @p1 and so on. The extension methods below add single parameters, either
 * with a value or without one, for an adapter to fill from a row's column.
 */
using System.Data;
using GALRIRIX.GARTARO.Data;

namespace GALRIRIX.GARTARO.DBUpdate
{
    /// <summary>
    /// Commands of the update steps: parameters are named @p0, @p1, ... after their place, and
    /// every command joins the update transaction when there is one.
    /// </summary>
    internal static class DBUpdateSql
    {
        /// <summary>
        /// Returns the row count the provider reports from ExecuteNonQuery; the command is disposed
        /// once it has run.
        /// </summary>
        public static int Execute(IDbConnection conn, IDbTransaction tr, string sql, params object[] args)
        {
            using (IDbCommand cmd = Create(conn, tr, sql, args))
                return cmd.ExecuteNonQuery();
        }

        public static DataTable Select(IDbConnection conn, IDbTransaction tr, string sql, params object[] args)
        {
            var table = new DataTable();
            // The reader is read to the end and closed before the table is returned, so a caller
            // can run more commands on the same connection while it goes through the rows, as the
            // JSON steps do.
            using (IDbCommand cmd = Create(conn, tr, sql, args))
            using (IDataReader reader = cmd.ExecuteReader())
                table.Load(reader);
            return table;
        }

        private static IDbCommand Create(IDbConnection conn, IDbTransaction tr, string sql, object[] args)
        {
            IDbCommand cmd = conn.CreateCommand();
            cmd.CommandText = sql;
            cmd.Transaction = tr;
            // Arguments are bound in order: with (sql, true, id), true becomes @p0 and id becomes
            // @p1; a null argument becomes DBNull in AddWithValue.
            for (int i = 0; i < args.Length; i++)
                cmd.AddWithValue("@p" + i, args[i]);
            return cmd;
        }

        /// <summary>The parameter form the update steps call on a command.</summary>
        public static void AddWithValue(this IDbCommand cmd, string name, object value)
        {
            IDbDataParameter parameter = cmd.CreateParameter();
            parameter.ParameterName = name;
            parameter.Value = value ?? System.DBNull.Value;
            cmd.Parameters.Add(parameter);
        }

        public static void AddParameterWithValue(this IDbCommand cmd, string name, object value, DbType type)
        {
            IDbDataParameter parameter = cmd.CreateParameter();
            parameter.ParameterName = name;
            parameter.DbType = type;
            parameter.Value = value ?? System.DBNull.Value;
            cmd.Parameters.Add(parameter);
        }

        /// <summary>A parameter an adapter fills from the column sourceColumn of each row it writes.</summary>
        public static void AddParameterWithoutValue(this IDbCommand cmd, string name, DbType type, int size, string sourceColumn)
        {
            IDbDataParameter parameter = cmd.CreateParameter();
            parameter.ParameterName = name;
            parameter.DbType = type;
            // A size of zero or less leaves Size at the provider's default.
            if (size > 0) parameter.Size = size;
            parameter.SourceColumn = sourceColumn;
            cmd.Parameters.Add(parameter);
        }

        /// <summary>The same with every property of the parameter given.</summary>
        public static void AddParameterWithoutValue(this IDbCommand cmd, string name, DbType type, int size, ParameterDirection direction,
            bool isNullable, byte precision, byte scale, string sourceColumn, DataRowVersion sourceVersion)
        {
            cmd.AddParameterWithoutValue(name, type, size, sourceColumn);
            // Takes the parameter just added, the last one in the collection, so the remaining
            // properties can be set on it.
            var parameter = (IDbDataParameter)cmd.Parameters[cmd.Parameters.Count - 1];
            parameter.Direction = direction;
            // IsNullable is read-only on IDbDataParameter and can be set only on DbParameter, so
            // other providers keep their own value.
            if (parameter is System.Data.Common.DbParameter dbParameter) dbParameter.IsNullable = isNullable;
            parameter.Precision = precision;
            parameter.Scale = scale;
            parameter.SourceVersion = sourceVersion;
        }

        public static IDbDataAdapter GetAdapter(this IDbConnection conn) => DBUpdateFactory.GetAdapter(conn);
    }
}
