/*
 * Moves worker names into Contact and makes every Worker row refer to a Contact during the
 * database step to 3.220. The public Update stores the connection and transaction in fields and
 * then runs the steps in sequence. Workers without a valid contact_id get a new GUID, and a
 * Contact row is inserted for each worker that lacks one. Then contact_id becomes NOT NULL with a
 * cascading foreign key, the name columns are dropped from Worker, and a snils column is added. An
 * OleDbConnection selects the Access form of each statement; any other connection gets the
 * Postgres form.
 */
using System.Text;
using log4net;
using GALRIRIX.GARTARO.Data;
using System;
using System.Data;
using System.Data.OleDb;
using System.Linq;

namespace GALRIRIX.GARTARO.DBUpdate.ContactUpdate
{
    public class WorkerUpdate32104To3220
    {
        private readonly ILog m_logger = LogManager.GetLogger(typeof(WorkerUpdate32104To3220));
        /// <summary>
        /// Both fields are set by the public Update before any step runs, and every private method
        /// reads them instead of taking its own parameters.
        /// </summary>
        private IDbConnection _connection;
        private IDbTransaction _transaction;

        /// <summary>
        /// Runs only for version 3.220 with an unset build, which System.Version reports as Build
        /// -1, so "3.220.0" is skipped.
        /// </summary>
        public static void UpdateWorker3220( Version versionDB,IDbConnection connection,  IDbTransaction updateTrans )
        {
            if ((versionDB.Major == 3 ) && (versionDB.Minor == 220) && versionDB.Build < 0)
            {
                WorkerUpdate32104To3220 upd = new WorkerUpdate32104To3220();
                upd.Update(connection, updateTrans);
            }
        }

        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            this.m_logger.InfoFormat("Начало обновления работников версии {0}", "3.210.4 -- 3.220");
            _connection = connection;
            _transaction = updateTrans;
            this.Update();
        }

        /// <summary>
        /// The order is required: the new ids must exist before the INSERT copies them, Contact
        /// rows must exist before the foreign key is added, and the names must be copied before
        /// their columns are dropped.
        /// </summary>
        private void Update()
        {
            this.CreateNewContactRecords();
            this.AddCommonProperties();
            this.AddConstraints();
            this.RemoveCommonProperties();
            this.AddSnilsField();
        }

        /// <summary>
        /// Assigns a fresh GUID to each selected worker and writes it back through the adapter.
        /// Fill leaves the rows unchanged, so each edited row becomes Modified and the adapter runs
        /// UpdateCommand once per worker.
        /// </summary>
        private void CreateNewContactRecords()
        {
            var ds = this.GetNewContacts(_transaction);
            foreach (var worker in ds.Worker)
            {
                worker.contact_id = Guid.NewGuid();
            }

            var adapter = _connection.GetAdapter();
            // Maps the default source table name "Table" to the typed dataset's Worker table, the
            // same mapping GetNewContacts uses for Fill.
            adapter.TableMappings.Add("Table", "Worker");
            adapter.UpdateCommand = CreateUpdateCommandForNewContacts(_transaction);
            adapter.UpdateCommand.Transaction = _transaction;
            // Workers that already refer to an existing Contact were never loaded, so they keep
            // their contact_id.
            adapter.Update(ds);
        }

        /// <summary>
        /// Copies the names and author of each worker into a new Contact row, and wraps any failure
        /// in BOException.
        /// </summary>
        private void AddCommonProperties()
        {
            using (var command = CreateAddingCommand(_transaction))
            {
                try
                {
                    command.ExecuteNonQuery();
                }
                catch (Exception ex)
                {
                    throw new BOException("Произошла ошибка при переносе данных из работников в контрагенты", ex);
                }
            }
        }

        private IDbCommand CreateAddingCommand(IDbTransaction transaction)
        {
            IDbCommand command = _connection.CreateCommand();
            command.Transaction = transaction;
            // NOT EXISTS skips workers whose Contact already exists, so only workers still without
            // a matching Contact, such as those given ids in the first step, are inserted.
            command.CommandText = "INSERT INTO Contact (contact_id, type_id, firstname, lastname, middlename, author) "
                + "SELECT w.contact_id, @type_id, w.firstname, w.lastname, w.middlename, w.author "
                + "FROM Worker as w "
                + "WHERE NOT EXISTS (SELECT * FROM Contact as c WHERE c.contact_id = w.contact_id)";

            // Every inserted Contact gets this same type id.
            command.AddParameterWithValue("@type_id", Guid.Parse("00000001-0000-0000-0000-000000000000"), DbType.Guid);

            return command;
        }

        private WorkerDS GetNewContacts(IDbTransaction transaction)
        {
            using (var selectCommand = _connection.CreateCommand())
            {
                var selectAdapter = _connection.GetAdapter();

                // Picks workers whose contact_id is NULL, equals @empty_id, or refers to no
                // Contact row; CreateNewContactRecords then gives each of them a new id.
                selectCommand.CommandText = "SELECT * "
                    + "FROM Worker "
                    + "WHERE contact_id is NULL OR contact_id = @empty_id OR NOT EXISTS(SELECT * FROM Contact WHERE Contact.contact_id = Worker.contact_id)";
                selectCommand.AddParameterWithValue("@empty_id", Guid.Empty, DbType.Guid);

                selectAdapter.SelectCommand = selectCommand;
                selectAdapter.TableMappings.Add("Table", "Worker");

                WorkerDS ds = new WorkerDS();
                selectAdapter.Fill(ds);

                return ds;
            }
        }

        /// <summary>
        /// The parameters carry no value and are given the source column names contact_id and
        /// worker_id, so the adapter fills them from each modified row; they are added in
        /// placeholder order.
        /// </summary>
        private IDbCommand CreateUpdateCommandForNewContacts(IDbTransaction transaction)
        {
            IDbCommand updateCommand = _connection.CreateCommand();
            updateCommand.Transaction = transaction;
            updateCommand.CommandText = "UPDATE Worker SET contact_id=@contact_id WHERE worker_id = @worker_id";

            updateCommand.AddParameterWithoutValue("@contact_id", DbType.Guid, 0, "contact_id");
            updateCommand.AddParameterWithoutValue("@worker_id", DbType.Guid, 0, "worker_id");

            return updateCommand;
        }

        /// <summary>
        /// Makes contact_id NOT NULL first and adds the foreign key second, each in its own
        /// command. Both depend on the earlier steps having given every worker an existing Contact,
        /// and any failure is wrapped in BOException.
        /// </summary>
        private void AddConstraints()
        {
            try
            {
                using (var command = _connection.CreateCommand())
                {
                    command.Transaction = _transaction;
                    if (_connection is OleDbConnection)
                        command.CommandText = this.CreateSQLToAlterIdFieldToNotNUllForAccess();
                    else
                        command.CommandText = this.CreateSQLToAlterIdFieldToNotNUllForPostgres();
                    command.ExecuteNonQuery();
                }

                using (var command = _connection.CreateCommand())
                {
                    command.Transaction = _transaction;
                    if (_connection is OleDbConnection)
                        command.CommandText = this.CreateSQLToAlterForAccess();
                    else
                        command.CommandText = this.CreateSQLToAlterForPostgres();
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при создании ограничений таблицы работников", ex);
            }
        }

        private string CreateSQLToAlterForAccess()
        {
            var builder = new StringBuilder();
            builder.Append(
                        "ALTER TABLE Worker ");
            builder.Append(
                        "ADD CONSTRAINT Worker_Contact_FK FOREIGN KEY (contact_id) ");
            builder.Append(
                        "REFERENCES Contact (contact_id) ON UPDATE CASCADE ON DELETE CASCADE;");

            return builder.ToString();
        }

        /// <summary>
        /// Access changes nullability by restating the column type as GUID NOT NULL, whereas
        /// Postgres uses SET NOT NULL.
        /// </summary>
        private string CreateSQLToAlterIdFieldToNotNUllForAccess()
        {
            var builder = new StringBuilder();
            builder.Append(
                        "ALTER TABLE Worker ");
            builder.Append(
                        "ALTER COLUMN contact_id GUID NOT NULL;");

            return builder.ToString();
        }

        private string CreateSQLToAlterIdFieldToNotNUllForPostgres()
        {
            var builder = new StringBuilder();
            builder.Append(
                        "ALTER TABLE Worker ");
            builder.Append(
                        "ALTER COLUMN contact_id SET NOT NULL;");

            return builder.ToString();
        }

        /// <summary>
        /// The Postgres key is declared DEFERRABLE INITIALLY IMMEDIATE, so it is checked after each
        /// statement unless a transaction defers it; the Access form has no such clause.
        /// </summary>
        private string CreateSQLToAlterForPostgres()
        {
            var builder = new StringBuilder();
            builder.Append(
                        "ALTER TABLE Worker ");
            builder.Append(
                        "ADD CONSTRAINT Worker_Contact_FK FOREIGN KEY (contact_id) ");
            builder.Append(
                        "REFERENCES Contact (contact_id) ON UPDATE CASCADE ON DELETE CASCADE DEFERRABLE INITIALLY IMMEDIATE;");

            return builder.ToString();
        }

        /// <summary>
        /// Has no try/catch of its own, so a failure reaches the caller as the provider's exception
        /// rather than as a BOException.
        /// </summary>
        private void RemoveCommonProperties()
        {
            using (var command = this.CreateRemovingCommand(_transaction))
            {
                command.ExecuteNonQuery();
            }
        }

        private IDbCommand CreateRemovingCommand(IDbTransaction transaction)
        {
            IDbCommand command = _connection.CreateCommand();
            command.Transaction = transaction;
            // Access accepts one DROP COLUMN followed by a list of columns; the other branch
            // repeats DROP COLUMN for each of the three.
            if (_connection is OleDbConnection)
                command.CommandText = "ALTER TABLE Worker DROP COLUMN firstname, lastname, middlename";
            else
                command.CommandText = "ALTER TABLE Worker DROP COLUMN firstname, DROP COLUMN lastname, DROP COLUMN middlename;";

            return command;
        }

        private void AddSnilsField()
        {
            using (var command = this.CreateAddingColumnCommand(_transaction))
            {
                command.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Adds snils as a 14-character text column, TEXT(14) for Access and varchar(14) otherwise.
        /// Existing rows get NULL in it, because no default is given.
        /// </summary>
        private IDbCommand CreateAddingColumnCommand(IDbTransaction transaction)
        {
            IDbCommand command = _connection.CreateCommand();
            command.Transaction = transaction;
            if (_connection is OleDbConnection)
                command.CommandText = "ALTER TABLE Worker ADD COLUMN snils TEXT(14)";
            else
                command.CommandText = "ALTER TABLE Worker ADD COLUMN snils varchar(14)";
            return command;
        }
    }
}
