/*
 * Integration tests of single database upgrade steps, each run against a PostgreSQL database
 * rebuilt from scratch. The constructor drops and recreates the database over an admin connection
 * to the postgres database. It then opens the shared connection and runs each .sql file of the
 * schema folder in ordinal name order. A test seeds rows with Execute, calls one step on that
 * connection (or the whole RunUpdateDB), and reads the outcome back with a scalar query. xUnit
 * builds a new instance per test, so each test starts from a freshly built schema.
 */
using System;
using System.IO;
using System.Linq;
using GALRIRIX.GARTARO.DBUpdate.Controllers;
using GALRIRIX.GARTARO.DBUpdate.DebtorDebt;
using GALRIRIX.GARTARO.DBUpdate.DebtorDebtUpdate;
using GALRIRIX.GARTARO.DBUpdate.DebtorFamily;
using GALRIRIX.GARTARO.DBUpdate.DebtorUpdate;
using GALRIRIX.GARTARO.DBUpdate.MailUpdate;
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
        /// <summary>
        /// Holds everything but the database name, which each connection appends. With pooling off,
        /// disposing a connection ends its server session instead of keeping it in a pool.
        /// </summary>
        private const string Server = "Host=localhost;Port=5432;Username=gartaro;Password=gartaro;Pooling=false;";
        private const string Database = "gartaro_update_test";
        /// <summary>
        /// The procedure_id that AddDebt gives every ManagerProcedure row it inserts.
        /// </summary>
        private static readonly Guid Bankruptcy = new Guid("00000006-0000-0000-0000-000000000000");
        private readonly NpgsqlConnection conn;

        public DBUpdateTests()
        {
            using (var admin = new NpgsqlConnection(Server + "Database=postgres"))
            {
                admin.Open();
                // FORCE ends other sessions still connected to the database so they can't block
                // the drop; IF EXISTS lets a run pass when there is nothing to drop.
                Execute(admin, $"DROP DATABASE IF EXISTS {Database} WITH (FORCE)");
                Execute(admin, $"CREATE DATABASE {Database}");
            }
            conn = new NpgsqlConnection(Server + "Database=" + Database);
            conn.Open();
            // Ordinal sorting gives the same byte-wise order whatever the machine's culture, so
            // each script runs after every script whose name sorts before it.
            foreach (string file in Directory.GetFiles(SqlFolder(), "*.sql").OrderBy(f => f, StringComparer.Ordinal))
                Execute(conn, File.ReadAllText(file));
        }

        public void Dispose() => conn.Dispose();

        [Fact]
        public void RunUpdateDB_OnTheLastVersion_FindsNothingToUpdate()
        {
            string last = DBUpdateController.GetLastDBVersion().ToString();
            // Marks the database as already at the newest version. The upsert works whether or not
            // the schema scripts seeded a VERSION row, and ON CONFLICT (name) needs a unique
            // constraint on name.
            Execute(conn, "INSERT INTO SystemTable (name, value) VALUES ('VERSION', @p0) ON CONFLICT (name) DO UPDATE SET value = EXCLUDED.value", last);

            Assert.Empty(DBUpdateController.GetVersionsToUpdate(conn));
            // A pending version would need its embedded script; none is asked for here.
            GALRIRIX.GARTARO.DBUpdate.DBUpdate.RunUpdateDB(conn);

            // With nothing pending, RunUpdateDB must have left the VERSION value exactly as
            // written above.
            Assert.Equal(last, Execute(conn, "SELECT value FROM SystemTable WHERE name = 'VERSION'"));
        }

        [Fact]
        public void ExactWarning32601_NamesTheProceduresWhoseSumToExactExceedsTheDebt()
        {
            // Worked case: the first debt's ExactSumm 150 exceeds its Summ 100, while the second's
            // 100 equals it. So only the first procedure is expected, its debtor name followed by
            // " (КП)".
            AddDebt("Иванов И.И.", 100, 150);
            AddDebt("Петров П.П.", 100, 100);

            var names = new DebtorsDebtExactWarningTo32601().GetWarningManagerProcedureNames(conn, null).ToList();

            Assert.Equal(new[] { "Иванов И.И. (КП)" }, names);
        }

        [Fact]
        public void DebtorDebt3260_KeepsTheStoredDeductions()
        {
            Guid id = Guid.NewGuid();
            // Compared as the exact stored string, so the step must leave this row as it is,
            // including number forms such as 100.0 and the empty notes.
            const string stored = "{\"deductList\":[{\"amount\":100.0,\"notes\":\"аванс\"},{\"amount\":200.0,\"notes\":\"\"}],\"totalAmount\":300.0}";
            Execute(conn, "INSERT INTO DeptorsDebt (ID, sum_debited, deduct_json) VALUES (@p0, 300, @p1)", id, stored);

            new DebtorDebtTo3260().Update(conn, null);

            Assert.Equal(stored, Execute(conn, "SELECT deduct_json FROM DeptorsDebt WHERE ID = @p0", id));
        }

        [Fact]
        public void DebtorDebtAnalyse3150_WritesThePretensionOfADebtWithARequest()
        {
            Guid id = Guid.NewGuid();
            // A debt flagged has_request and holding no pretension yet; the step is expected to
            // write a pretension JSON whose IsSend is true.
            Execute(conn, "INSERT INTO DeptorsDebt (ID, has_request) VALUES (@p0, TRUE)", id);

            new DebtorDebtUpdateAnalyse3140to3150().Update(conn, null);

            Assert.Contains("\"IsSend\":true", Execute(conn, "SELECT debt_pretenzion FROM DeptorsDebt WHERE ID = @p0", id) as string);
        }

        [Fact]
        public void DebtorName4400_ClearsTheNewLineOfADebtorWithoutFullname()
        {
            Guid id = Guid.NewGuid();
            // The name holds an embedded \n and no fullname is set. The step is expected to drop
            // the newline without putting a space in its place.
            Execute(conn, "INSERT INTO Deptor (deptor_id, name) VALUES (@p0, @p1)", id, "ООО\n«Ромашка»");

            new DebtorNameNewLineTo4400(conn, null).Update();

            Assert.Equal("ООО«Ромашка»", Execute(conn, "SELECT name FROM Deptor WHERE deptor_id = @p0", id));
        }

        [Fact]
        public void MailOut52002_RenamesOnlyTheOldCertificateType()
        {
            Guid id = Guid.NewGuid();
            // The second entry already holds the new type name and ends in the same
            // "CertificateModel, Mail" text as the first. It must come out unchanged, so a step
            // that also rewrote it would fail the assertion below.
            Execute(conn, "INSERT INTO MailOut (mail_id, personList_json) VALUES (@p0, @p1)", id,
                    "[{\"$type\":\"Mail.CertificateModel, Mail\"},{\"$type\":\"Mail.MarriageCertificateModel, Mail\"}]");

            MailOutTo52002.UpdatePersonListJson(new Version(5, 200, 2), conn, null);

            Assert.Equal("[{\"$type\":\"Mail.MarriageCertificateModel, Mail\"},{\"$type\":\"Mail.MarriageCertificateModel, Mail\"}]",
                         Execute(conn, "SELECT personList_json FROM MailOut WHERE mail_id = @p0", id));
        }

        [Fact]
        public void DebtorFamily6300_KeepsTheBirthOfASpouseWithoutAPassport()
        {
            Guid id = Guid.NewGuid();
            // The table the 6.300 script creates before this step runs.
            Execute(conn, "CREATE TABLE DebtorFamily (id uuid PRIMARY KEY, debtor_id uuid, contact_id uuid, lastname text, firstname text, middlename text, sex boolean, inn text, snils text, "
                    + "post_index text, region text, region_id smallint, city text, a_address text, birth_date timestamp, birth_place text, passport_serial text, passport_number text, "
                    + "passport_given_by text, passport_given_code text, passport_given_date timestamp, certificates_json text, previous_data_json text, relationship smallint, is_dependent boolean, "
                    + "is_heir boolean, living_wage_type smallint, no_pay_reason text, reach_age_notify smallint, request_foundation_type smallint, request_foundation_date timestamp, marriage_contracts_json text)");
            // The debtor JSON holds one spouse with a birth date and place but no passport fields.
            // The step is expected to move that spouse into DebtorFamily under the debtor's id.
            Execute(conn, "INSERT INTO Deptor (deptor_id, name, json) VALUES (@p0, @p1, @p2)", id, "Иванов И.И.",
                    "{\"spouses\":[{\"lastName\":\"Иванова\",\"firstName\":\"Мария\",\"birthDate\":\"1980-03-15\",\"birthPlace\":\"г. Тула\"}]}");

            MoveDebtorJsonToDebtorFamilyTo6300.RunUpdate(new Version(6, 300), conn, null);

            // DateTime equality means birth_date comes back as a timestamp at midnight of the
            // spouse's birthDate.
            Assert.Equal(new DateTime(1980, 3, 15), Execute(conn, "SELECT birth_date FROM DebtorFamily WHERE debtor_id = @p0", id));
            Assert.Equal("г. Тула", Execute(conn, "SELECT birth_place FROM DebtorFamily WHERE debtor_id = @p0", id));
        }

        /// <summary>
        /// Each call inserts a debtor, a procedure tied to it with the Bankruptcy procedure_id, and
        /// one debt of that procedure, all under fresh GUIDs so repeated calls never collide.
        /// </summary>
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
            // Walks up from the test output directory until one holds the data project folder, so
            // the scripts are found at any build output depth.
            var dir = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
            while (!Directory.Exists(Path.Combine(dir.FullName, "039_GALRIRIXGARTAROData")))
                dir = dir.Parent;
            return Path.Combine(dir.FullName, "039_GALRIRIXGARTAROData", "sql");
        }
    }
}
