/*
 * Applies a replica's changes to the main database. RunSync loads this database's tables, columns
 * and relations, asks the replica to build per-table diffs, and wraps every diff row in an
 * ObjectSync. It then passes these to SyncEngine, which marks each change as committed or not. The
 * chosen changes are written inside one transaction with relations dropped: inserts, then deletes,
 * then updates. Each change is logged whether or not it was committed. IsStructureMatch separately
 * checks that the replica's table set matches this database's.
 */
using GALRIRIX.SyncData;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using SchemaRelations;
using DbSync;
using App.ReplicaGroups;

namespace App.Replication
{
    class SyncDatabase : DatabaseSession
    {
        //---------------
        private TableGateway[] _tables;
        public TableGateway[] Tables
        {
            get
            {
                return _tables;
            }
            protected set
            {
                _tables = value;
            }
        }

        /// <summary>
        /// Passed unchanged to SyncEngine in DiffChanges.
        /// </summary>
        private Type[] _CustomFindersConflicts;
        public Type[] CustomFindersConflicts
        {
            get
            {
                return _CustomFindersConflicts;
            }
            set
            {
                _CustomFindersConflicts = value;
            }
        }


        //---------------

        public SyncDatabase(string connection_string)
        {
            ConnectionString = connection_string;
        }

        //---------------

        public void LoadTables()
        {
            // LoadTables rebuilds Tables on each call, so RunSync always works from the current
            // schema.
            OpenConnection();

            List<TableGateway> list = new List<TableGateway>();
            var tables_load = UtilsDatabase.GetTables(Connection);
            foreach (var table_name in tables_load)
            {
                TableGateway new_table = new TableGateway(table_name, this);
                list.Add(new_table);
            }
            Tables = list.ToArray();

            // Column schema for every table is read in one query, before LoadRelations runs.
            TableColumns = Connection.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Columns, null);

            LoadRelations();
        }

        //---------------

        public TableGateway FindTable(string table_name)
        {
            return Tables.FirstOrDefault(t => t.Name == table_name);
        }

        //---------------
        public void RunSync(GroupedDatabase replica, BackgroundWorkerSync worker)
        {
            // The order matters: Tables must exist before DiffChanges and the Apply methods call
            // FindTable, and replica diffs must exist before DiffChanges reads them.
            worker.ReportProgress(0, "Открытие базы данных");
            LoadTables();

            worker.ReportProgress(10, "Поиск изменений");
            replica.SyncGroups(worker, Logger);

            if (worker.SuspendCancellationPending) return;


            worker.ReportProgress(70, "Поиск конфликтов");
            var changes = DiffChanges(replica);
            // Every change lands in exactly one of the two counts, so CountSuccess plus CountError
            // equals the number of changes.
            worker.CountSuccess = changes.Count(c => c.IsCommit);
            worker.CountError = changes.Count(c => !c.IsCommit);

            if (worker.SuspendCancellationPending) return;

            worker.ReportProgress(80, "Загрузка изменений в основную базу");
            ApplyChanges(changes);
        }

        //---------------

        protected void ApplyChanges(GALRIRIX.SyncData.ObjectSync[] changes)
        {
            try
            {
                BeginTransaction();
                // Relations are dropped so that inserts, deletes and updates can run in any row
                // order without failing on links, then recreated before commit.
                DropRelations();

                ApplyInsertList(changes.Where(t => t.IsInsert));
                ApplyDeleteList(changes.Where(t => t.IsDelete));
                ApplyUpdateList(changes.Where(t => t.IsUpdate));

                CreateRelations();
                CommitTransaction();
            }
            catch (Exception e)
            {
                // Any failure runs RollbackTransaction before rethrowing; "throw e" resets the stack trace
                // to this frame.
                RollbackTransaction();

                throw e;
            }
        }

        //---------------

        protected void ApplyInsertList(IEnumerable<GALRIRIX.SyncData.ObjectSync> ListInsert)
        {
            foreach (var item in ListInsert)
                ApplyInsert(item);
        }
        protected void ApplyInsert(GALRIRIX.SyncData.ObjectSync row_insert)
        {
            if (row_insert.IsCommit)
            {
                // Rows are located by table name; a change for a table missing from Tables makes
                // FindTable return null.
                TableGateway table = FindTable(row_insert.Table.TableName);

                List<object> row_insert_values = new List<object>();
                foreach (DataColumn col in table.Columns)
                {
                    // Values are gathered in this table's column order, reading the replica row by
                    // column name, so the replica row must contain every main-table column.
                    row_insert_values.Add(row_insert.Row.Row[col.ColumnName]);
                }

                table.InsertRow(row_insert_values.ToArray());
            }
            // Logging happens even when IsCommit is false, so rejected changes still appear in the
            // log.
            Logger.WriteObjectLog(row_insert);
        }

        //---------------

        protected void ApplyDeleteList(IEnumerable<GALRIRIX.SyncData.ObjectSync> ListDelete)
        {
            foreach (var item in ListDelete)
                ApplyDelete(item);
        }
        protected void ApplyDelete(GALRIRIX.SyncData.ObjectSync row_delete)
        {
            if (row_delete.IsCommit)
            {
                TableGateway table = FindTable(row_delete.Table.TableName);

                // The target row is identified only by its key values taken from the replica row.
                var row_delete_values = table.GetKeyValues(row_delete.Row.Row);
                table.DeleteByKeys(row_delete_values);
            }
            Logger.WriteObjectLog(row_delete);
        }

        //---------------

        protected void ApplyUpdateList(IEnumerable<GALRIRIX.SyncData.ObjectSync> ListUpdate)
        {
            foreach (var item in ListUpdate)
                ApplyUpdate(item);
        }
        protected void ApplyUpdate(GALRIRIX.SyncData.ObjectSync row_update)
        {
            if (row_update.IsCommit)
            {
                TableGateway table = FindTable(row_update.Table.TableName);

                object[] row_update_values = table.GetKeyValues(row_update.Row.Row);

                // Only changed fields are written; for example, if only a price changed, the
                // update sets that one column where the table's keys equal the row's key values.
                var ListChangeFields = ((GALRIRIX.SyncData.RowSyncUpdate)row_update.Row).ChangeFields;
                string[] names = ListChangeFields.Select(c => c.ChangeColumn.Name).ToArray();
                object[] values = ListChangeFields.Select(c => c.NewValue).ToArray();

                string names_keys = table.BuildUpdateSql(names);

                table.ExecuteUpdate(names_keys, names, values,table.Keys, row_update_values);
            }
            Logger.WriteObjectLog(row_update);
        }

        //---------------

        public bool IsStructureMatch(GroupedDatabase replica)
        {
            OpenConnection();

            // схемы баз не имеют различий
            var tables = UtilsDatabase.GetTables(Connection);
            var tables_replica = UtilsDatabase.GetTables(replica.Connection);
            // Two empty databases match. Otherwise the replica must hold exactly twice as many
            // tables, for example 5 main tables against 10 replica tables, before any per-table
            // check runs.
            if (tables.Length == 0 && tables_replica.Length == 0) return true;

            // не равное количество таблиц основной и репликации
            if (tables_replica.Length != tables.Length * 2) return false;

            // сравнение таблиц
            foreach (var groupTable in CreateTableGroups(replica))
            {
                // Returns false at the first table out of sync.
                if (!groupTable.IsInSync())
                    return false;
            }

            return true;
        }
        //----------------

        protected SyncedTable[] CreateTableGroups(GroupedDatabase replica)
        {
            System.Collections.Generic.List<SyncedTable> list = new List<SyncedTable>();

            var tables = UtilsDatabase.GetTables(Connection);
            foreach (var table_name in tables)
            {
                // Each non-prefixed main table is paired with the replica table of the same name.
                if (!table_name.StartsWith("SYNC_"))
                    list.Add(new SyncedTable(this, table_name, replica, table_name));
            }

            return list.ToArray();
        }
        //---------------

        protected ObjectSync[] DiffChanges(GroupedDatabase replica)
        {
            List<TableSimple> listTables = new List<TableSimple>();
            // Relies on SyncGroups having already loaded the replica's groups and built each
            // group's Diff.
            replica.GroupTables.ToList().ForEach(group =>
            {
                listTables.Add(new TableSimple(group.Name, group.Keys));
            });

            List<ObjectSync> list = new List<ObjectSync>();

            foreach (var group in replica.GroupTables)
            {
                var table = listTables.First(t => t.TableName == group.Name);
                // All three kinds go into one list; ObjectSync starts each with IsCommit true, and
                // the IsInsert, IsDelete and IsUpdate flags later split them by row type.
                group.Diff.Insert.ToList().ForEach(row => list.Add(new ObjectSync(table, row)));
                group.Diff.Delete.ToList().ForEach(row => list.Add(new ObjectSync(table, row)));
                group.Diff.Update.ToList().ForEach(row => list.Add(new ObjectSync(table, row)));
            }

            // SyncEngine receives both databases, the candidate changes, the table key
            // descriptions and the custom conflict finders.
            SyncEngine finder = new SyncEngine(this, replica, list, listTables, CustomFindersConflicts);
            finder.Synchronize();

            // SyncEngine's ReplicaChanges list, not the candidate list built above, is what gets
            // counted and applied.
            return finder.ReplicaChanges.ToArray();
        }

        //---------------
    }
}
