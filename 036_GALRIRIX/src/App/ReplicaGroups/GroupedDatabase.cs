/*
 * Loads a replica database's tables as a set of SyncedTable objects and runs per-table operations
 * over that set. LoadGroups opens the connection and builds GroupTables once, skipping tables
 * whose names start with "SYNC_". CopyGroups and SyncGroups both call LoadGroups first, then call
 * Resync or BuildDiff on each table in array order. When a worker is supplied, they stop early on
 * cancellation, log the table's title and report progress. OpenConnection is redefined here to
 * mean "every group table is in sync".
 */
using System;
using System.Collections.Generic;
using System.Data.OleDb;
using System.Linq;
using GALRIRIX.SyncData;
using App.Replication;
using DbSync;

namespace App.ReplicaGroups
{
    class GroupedDatabase : DatabaseSession
    {
        //---------------------

        private SyncedTable[] _GroupTables;

        public SyncedTable[] GroupTables
        {
            get
            {
                return _GroupTables;
            }
            protected set
            {
                _GroupTables = value;
            }
        }

        /// <summary>
        /// Set once by LoadGroups, so later calls reuse the same SyncedTable instances rather than
        /// rescanning the schema.
        /// </summary>
        private bool _isLoaded;
        public bool IsLoaded
        {
            get
            {
                return _isLoaded;
            }
            protected set
            {
                _isLoaded = value;
            }
        }
        //---------------------

        public GroupedDatabase(string connection_string)
        {
            ConnectionString = connection_string;
        }

        //---------------

        public SyncedTable FindGroup(string table_name)
        {
            // The name match is exact and case-sensitive, and the method returns null when no
            // table matches.
            return GroupTables.FirstOrDefault(t => t.Name == table_name);
        }

        //---------------------


        public void LoadGroups()
        {
            // The base connection is opened on every call, even when the groups are already
            // loaded.
            base.OpenConnection();
            if (!IsLoaded)
            {
                System.Collections.Generic.List<SyncedTable> list = new List<SyncedTable>();

                var tables = UtilsDatabase.GetTables(Connection);
                foreach (var table_name in tables)
                {
                    // Prefixed tables are excluded, so GroupTables holds only the data tables.
                    if (!table_name.StartsWith("SYNC_"))
                        list.Add(new SyncedTable(this, table_name));
                }

                GroupTables = list.ToArray();
                IsLoaded = true;
            }
        }

        //---------------
        public void CopyGroups(GALRIRIX.SyncData.BackgroundWorkerTimer worker = null, GALRIRIX.SyncData.Logger logger = null)
        {
            LoadGroups();
            for (int i = 0; i < GroupTables.Length; i++)
            {
                if (worker != null)
                {
                    // Cancellation is checked before each table, so tables already processed stay
                    // processed when the method returns early.
                    if (worker.SuspendCancellationPending) return;

                    // The metadata lookup ignores case, unlike FindGroup.
                    var table = (ListTableInfo == null) ? null : ListTableInfo.FirstOrDefault(t => String.Compare(t.Name, GroupTables[i].Name, true) == 0);
                    var message = (table == null) || String.IsNullOrEmpty(table.TitleMany) ? null : " - копируются " + table.TitleMany;
                    // A log line is written only when metadata exists, has a non-empty TitleMany,
                    // is marked WriteInLog, and a logger was passed.
                    if ((message != null) && (table.WriteInLog) && (logger != null))
                        logger.WriteLine(message);

                    worker.ReportProgress(GroupTables.Length, i, 0, 95);
                }
                GroupTables[i].Resync();
            }
        }

        //---------------
        public void SyncGroups(GALRIRIX.SyncData.BackgroundWorkerTimer worker = null, GALRIRIX.SyncData.Logger logger = null)
        {
            LoadGroups();
            for (int i = 0; i < GroupTables.Length; i++)
            {
                if (worker != null)
                {
                    if (worker.SuspendCancellationPending) return;

                    var table = (ListTableInfo == null) ? null : ListTableInfo.FirstOrDefault(t => String.Compare(t.Name, GroupTables[i].Name, true) == 0);
                    var message = (table == null) || String.IsNullOrEmpty(table.TitleMany) ? null : " - синхронизируются " + table.TitleMany;
                    if ((message != null) && (table.WriteInLog) && (logger != null))
                        logger.WriteLine(message);

                    // The 10 and 70 bounds match the percentages SyncDatabase.RunSync reports
                    // before and after this call.
                    worker.ReportProgress(GroupTables.Length, i, 10, 70);
                }
                // Fills each table's Diff, which SyncDatabase.DiffChanges later reads as Insert,
                // Delete and Update rows.
                GroupTables[i].BuildDiff();
            }
        }
        //---------------

        public new bool OpenConnection()
        {
            LoadGroups();
            foreach (var groupTable in GroupTables)
            {
                // Stops at the first table out of sync; with no group tables the result is true.
                if (!groupTable.IsInSync()) return false;
            }

            return true;
        }




        //---------------
    }
}
