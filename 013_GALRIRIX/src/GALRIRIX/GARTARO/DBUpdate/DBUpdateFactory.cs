/*
 * Builds ADO.NET objects that do not depend on the provider: a command with its text set on a
 * given connection, and an empty data adapter whose class is picked from the connection's runtime
 * type. Callers attach their own select command before filling.
 */
using System;
using System.Data;
using Npgsql;

namespace GALRIRIX.GARTARO.DBUpdate
{
    public static class DBUpdateFactory
    {
        public static IDbCommand CreateDbCommand(String commandText, IDbConnection conn)
        {
            // The command gets no transaction here, so callers that need one must set it
            // themselves.
            IDbCommand newCmd = conn.CreateCommand();
            newCmd.CommandText = commandText;
            return newCmd;
        }

        public static IDbDataAdapter GetAdapter(IDbConnection conn)
        {
            if (conn is NpgsqlConnection)
                return new NpgsqlDataAdapter();
            else if (conn is System.Data.OleDb.OleDbConnection)
                return new System.Data.OleDb.OleDbDataAdapter();
            
            // Any other connection class ends up here, and so does a null connection, because both
            // type checks are false for null.
            throw new NotImplementedException("Данный тип подключения не поддерживается");
        }
    }
}
