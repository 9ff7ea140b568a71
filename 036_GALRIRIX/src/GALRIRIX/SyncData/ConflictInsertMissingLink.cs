/*
 * Handles an insert whose linked row exists neither in master nor among pending inserts. Resolving
 * it reads that row from the replica database, wraps it as a new insert change for the matching
 * table, and appends it to ReplicaChanges. Nothing is added if the replica lacks the row.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using DbSync;

namespace GALRIRIX.SyncData
{
    public class ConflictInsertMissingLink : Conflict
    {
        public LinkObject Link { get; protected set; }

        public ObjectSync NewObject { get; protected set; }

        internal ConflictInsertMissingLink(SyncEngine master, ObjectSync obj, LinkObject link)
            : base(master, obj)
        {
            Link = link;
        }

        public override void Resolve()
        {
            DataRow row = Master.get_row(Master.ReplicaDb, Link);

            if (row != null)
            {
                // First throws if Master has no table with the link's table name.
                TableSimple table = Master.Tables.First(t => t.TableName == Link.Table.TableName);

                RowSyncInsert newRow = new RowSyncInsert();
                newRow.Row = row;

                NewObject = new ObjectSync(table, newRow);

                // Skips the add when an equal change is already queued, so resolving twice does
                // not duplicate it.
                if (!Master.ReplicaChanges.Contains(NewObject, new ObjectSyncComparer()))
                {
                    Master.ReplicaChanges.Add(NewObject);
                }
            }
        }

        public class ObjectSyncComparer : IEqualityComparer<ObjectSync>
        {
            public bool Equals(ObjectSync x, ObjectSync y)
            {
                // Objects from different tables never match.
                if (!x.Table.Equals(y.Table)) return false;

                // Only keys with the same field name are compared. So objects sharing no key field
                // names count as equal.
                foreach (var x_key in x.Keys)
                {
                    foreach (var y_key in y.Keys)
                    {
                        if ((x_key.Field == y_key.Field) && !x_key.Value.Equals(y_key.Value))
                        {
                            return false;
                        }
                    }
                }

                return true;
            }

            public int GetHashCode(ObjectSync obj)
            {
                // Hashes the Keys collection object itself, not its field values.
                return obj.Keys.GetHashCode();
            }
        }

    }
}
