/*
 * Treats deletes still marked for commit as conflicts. For each one, Find returns exactly one
 * ConflictDelete without looking anything up in the master database.
 */
using System.Collections.Generic;
using DbSync;

namespace GALRIRIX.SyncData
{
    public class FinderConflictsDelete : FinderConflicts
    {
        internal FinderConflictsDelete(SyncEngine master)
            : base(master)
        {
        }

        protected override bool IsCheckObject(ObjectSync obj)
        {
            // Changes already withheld are not checked again.
            return obj.IsDelete && obj.IsCommit;
        }

        protected override List<Conflict> Find(ObjectSync obj)
        {
            var list_conflicts = new List<Conflict>();

            list_conflicts.Add(new ConflictDelete(Master, obj));

            return list_conflicts;
        }
    }
}
