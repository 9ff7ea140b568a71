/*
 * Resolves an update whose target row no longer exists in master by withholding the update from
 * commit.
 */
using DbSync;

namespace GALRIRIX.SyncData

{
    public class ConflictUpdateRowDeleted : Conflict
    {
        internal ConflictUpdateRowDeleted(SyncEngine master, ObjectSync obj)
            : base(master, obj)
        {
        }

        public override void Resolve()
        {
            Obj.IsCommit = false;
        }
    }
}
