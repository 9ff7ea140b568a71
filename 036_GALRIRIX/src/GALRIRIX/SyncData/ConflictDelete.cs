/*
 * Resolves a delete conflict by clearing the commit flag, so that delete is not applied.
 */
using DbSync;
namespace GALRIRIX.SyncData
{
    public class ConflictDelete : Conflict
    {
        internal ConflictDelete(SyncEngine master, ObjectSync obj)
            : base(master, obj)
        {
        }

        public override void Resolve()
        {
            Obj.IsCommit = false;
        }
    }
}
