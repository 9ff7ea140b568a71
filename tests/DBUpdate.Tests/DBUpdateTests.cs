using System;
using System.IO;
using System.Linq;
using GALRIRIX.GARTARO.DBUpdate.Controllers;
using GALRIRIX.GARTARO.DBUpdate.DebtorDebt;
using Npgsql;
using Xunit;

namespace DBUpdate.Tests
{
    /// <summary>
    /// Each test gets a fresh database gartaro_update_test built from 039's schema, on the local
    /// PostgreSQL that scripts/db.sh starts (the gartaro role may create databases).
    /// </summary>
    public class DBUpdateTests : IDisposable
    {
        private const string Server = "Host=localhost;Port=5432;Username=gartaro;Password=gartaro;Pooling=false;";
        private const string Database = "gartaro_update_test";
        private static readonly Guid Bankruptcy = new Guid("00000006-0000-0000-0000-000000000000");
        private readonly NpgsqlConnection conn;

        public DBUpdateTests()
        {
            using (var admin = new NpgsqlConnection(Server + "Database=postgres"))
            {
                admin.Open();
                Execute(admin, $"DROP DATABASE IF EXISTS {Database} WITH (FORCE)");
                Execute(admin, $"CREATE DATABASE {Database}");
            }
            conn = new NpgsqlConnection(Server + "Database=" + Database);
            conn.Open();
            foreach (string file in Directory.GetFiles(SqlFolder(), "*.sql").OrderBy(f => f, StringComparer.Ordinal))
                Execute(conn, File.ReadAllText(file));
        }

        public void Dispose() => conn.Dispose();

        [Fact]
        public void RunUpdateDB_OnTheLastVersion_FindsNothingToUpdate()
        {
            string last = DBUpdateController.GetLastDBVersion().ToString();
            Execute(conn, "INSERT INTO SystemTable (name, value) VALUES ('VERSION', @p0) ON CONFLICT (name) DO UPDATE SET value = EXCLUDED.value", last);

            Assert.Empty(DBUpdateController.GetVersionsToUpdate(conn));
            // A pending version would need its embedded script; none is asked for here.
            GALRIRIX.GARTARO.DBUpdate.DBUpdate.RunUpdateDB(conn);

            Assert.Equal(last, Execute(conn, "SELECT value FROM SystemTable WHERE name = 'VERSION'"));
        }

        [Fact]
        public void ExactWarning32601_NamesTheProceduresWhoseSumToExactExceedsTheDebt()
        {
            AddDebt("Иванов И.И.", 100, 150);
            AddDebt("Петров П.П.", 100, 100);

            var names = new DebtorsDebtExactWarningTo32601().GetWarningManagerProcedureNames(conn, null).ToList();

            Assert.Equal(new[] { "Иванов И.И. (КП)" }, names);
        }

        private void AddDebt(string debtor, double summ, double exactSumm)
        {
            Guid deptorId = Guid.NewGuid(), manprocId = Guid.NewGuid();
            Execute(conn, "INSERT INTO Deptor (deptor_id, name) VALUES (@p0, @p1)", deptorId, debtor);
            Execute(conn, "INSERT INTO ManagerProcedure (manproc_id, procedure_id, deptor_id) VALUES (@p0, @p1, @p2)", manprocId, Bankruptcy, deptorId);
            Execute(conn, "INSERT INTO DeptorsDebt (ID, manproc_id, Summ, ExactSumm) VALUES (@p0, @p1, @p2, @p3)", Guid.NewGuid(), manprocId, summ, exactSumm);
        }

        private static object Execute(NpgsqlConnection connection, string sql, params object[] args)
        {
            using (var cmd = new NpgsqlCommand(sql, connection))
            {
                for (int i = 0; i < args.Length; i++)
                    cmd.Parameters.AddWithValue("@p" + i, args[i]);
                return cmd.ExecuteScalar();
            }
        }

        private static string SqlFolder()
        {
            var dir = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
            while (!Directory.Exists(Path.Combine(dir.FullName, "039_GALRIRIXGARTAROData")))
                dir = dir.Parent;
            return Path.Combine(dir.FullName, "039_GALRIRIXGARTAROData", "sql");
        }
    }
}
