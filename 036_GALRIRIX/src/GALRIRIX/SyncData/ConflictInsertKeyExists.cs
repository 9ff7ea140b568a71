/*
 * Handles an insert whose key already matches a row in the master database. Resolving it drops the
 * insert.
 */
using System.Data;
using DbSync;

namespace GALRIRIX.SyncData
{
    public class ConflictInsertKeyExists : Conflict
    {
        public LinkObject Link { get; protected set; }

        public DataRow RowInMasterDB { get; protected set; }


        internal ConflictInsertKeyExists(SyncEngine master, ObjectSync obj, DataRow row) : base(master, obj)
        {
            RowInMasterDB = row;
        }

        public override void Resolve()
        {
            Obj.IsCommit = false;

            // Every change linked to the dropped object is repointed at the existing master row.
            foreach (var item in Master.ReplicaChanges)
            {
                if (item.IsLinked(Obj))
                {
                    item.ChangeLinked(RowInMasterDB);
                }
            }
        }

    }
}
