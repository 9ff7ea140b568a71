/*
 * Runs a SQL query on the shared DBCommon connection and writes each result row as one line, with
 * the column values joined by semicolons. Exceptions are left for the calling report to catch.
 */
using System;
using System.IO;
using System.Linq;

namespace Reporting {
    class SqlExporter {
        public static void Export(string sql, StreamWriter writer) {
            GALRIRIX.GARTARO.Data.DBCommon.OpenDatabaseConnection(false);
            var command = GALRIRIX.GARTARO.Data.DBCommon.g_Connection.CreateCommand();
            command.CommandText = sql;
            var reader = command.ExecuteReader();
            if (reader == null) {
                return;
            }
            while (reader.Read()) {
                var row = new System.Collections.Generic.List<string>();
                for (int i = 0; i < reader.FieldCount; i++) {
                    // Each value goes through ToString, so a database null, read as DBNull,
                    // becomes an empty string: a row of "a", null, "c" is written as "a;;c".
                    row.Add(reader[i].ToString());
                }
                writer.WriteLine(String.Join(";", row.ToArray()));
            }
            reader.Close();
        }
    }
}
