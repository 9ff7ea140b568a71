using System;
using System.Data;
using GALRIRIX.GARTARO.Data;

namespace GARTARO.DBHelpers
{
    /// <summary>
    /// Command and reader helpers of the debtor-family update steps, for both MS Access and
    /// PostgreSQL connections.
    /// </summary>
    public static class DBCommandsHelper
    {
        public static bool IsMSAccess(IDbConnection conn) => DB.GetConnectionType(conn) == DB.DBConnectionType.Access;

        public static void AddParameterWithValue(IDbCommand cmd, string name, DbType type, object value)
        {
            IDbDataParameter parameter = cmd.CreateParameter();
            parameter.ParameterName = name;
            parameter.DbType = type;
            parameter.Value = DbValue(value);
            cmd.Parameters.Add(parameter);
        }

        /// <summary>The value as a command takes it: null becomes DBNull.</summary>
        public static object DbValue(object value) => value ?? DBNull.Value;

        /// <summary>The field's value, or def where the reader has no such field or the field is null.</summary>
        public static T ReadOrDefault<T>(IDataReader reader, string name, T def = default(T))
        {
            int i;
            try { i = reader.GetOrdinal(name); }
            catch (IndexOutOfRangeException) { return def; }
            object value = reader.GetValue(i);
            if (value == null || value is DBNull) return def;
            if (value is T typed) return typed;
            return (T)Convert.ChangeType(value, Nullable.GetUnderlyingType(typeof(T)) ?? typeof(T));
        }
    }
}
