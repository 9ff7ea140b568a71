/*
 * Finds committed inserts that refer to rows which will not exist after sync. A link is a conflict
 * only if no pending change inserts its target and the master database lacks it too.
 */
using System.Collections.Generic;
using DbSync;

namespace GALRIRIX.SyncData
{
    public class FinderConflictsInsertMissingLink : FinderConflicts
    {
        internal FinderConflictsInsertMissingLink(SyncEngine master)
            : base(master)
        {
        }

        protected override bool IsCheckObject(ObjectSync obj)
        {
            return obj.IsInsert && obj.IsCommit;
        }

        protected override List<Conflict> Find(ObjectSync obj)
        {
            var list_conflicts = new List<Conflict>();

            foreach (var link in obj.Links)
            {
                // A target inserted by another pending change counts as present even though master
                // lacks it.
                if (!Master.HasInsertedRow(Master.ListObjectsChanges, link) && !Master.ExistsInMaster(Master.MasterDb, link))
                {
                    list_conflicts.Add(new ConflictInsertMissingLink(Master, obj, link));
                }
            }

            return list_conflicts;
        }

    }
}
