/*
 * Detects committed updates that clash with master. It looks up the master row by the update's
 * keys; if the row is gone, it reports ConflictUpdateRowDeleted. Otherwise it diffs the current
 * master row against RowOld over the sync columns. Columns changed in master since the replica
 * read them are intersected with the columns the replica changed.
 */
using System.Collections.Generic;
using System.Data;
using System.Linq;
using DbSync;
using SchemaRelations;

namespace GALRIRIX.SyncData
{
    public class FinderConflictsUpdate : FinderConflicts
    {
        internal FinderConflictsUpdate(SyncEngine master)
            : base(master)
        {
        }

        protected override bool IsCheckObject(ObjectSync obj)
        {
            return obj.IsUpdate && obj.IsCommit;
        }

        protected override List<Conflict> Find(ObjectSync obj)
        {
            var list_conflicts = new List<Conflict>();

            TableGateway table = Master.MasterDb.FindTable(obj.Table.TableName);

            // A null row means master has deleted the row being updated.
            DataRow row = table.FindRowByValues(obj.Keys);

            if (row == null)
            {
                list_conflicts.Add(new ConflictUpdateRowDeleted(Master, obj));
            }
            else
            {
                var rowSync = obj.Row as RowSyncUpdate;

                // A null result means master holds the same values as RowOld, so no clash is
                // possible.
                RowSyncUpdate rowDiff = RowSyncUpdate.GetDiff(rowSync.RowOld, row, table.ColumnsSync);

                if (rowDiff != null)
                {
                    var changes = new List<FieldChange>();

                    // For example, if the replica changed Name and Price and master changed Price
                    // and Qty, only Price clashes.
                    foreach (var change in rowDiff.ChangeFields)
                    {
                        changes.AddRange(rowSync.ChangeFields.Where(c => c.ChangeColumn.Name == change.ChangeColumn.Name));
                    }

                    // If master changed only columns the replica left alone, no conflict is
                    // raised.
                    if (changes.Count > 0)
                    {
                        list_conflicts.Add(new ConflictUpdateFieldClash(Master, obj, changes.ToArray()));
                    }
                }
            }

            return list_conflicts;
        }
    }
}
