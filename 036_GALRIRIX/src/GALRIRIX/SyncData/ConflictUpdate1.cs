using DbSync;

namespace GALRIRIX.SyncData

{
    /// <summary>
    /// Resolves an update whose row is gone from master by not committing it.
    /// </summary>
    public class ConflictUpdate1 : Conflict
    {
        internal ConflictUpdate1(SyncEngine master, ObjectSync obj)
            : base(master, obj)
        {
        }

        public override void Resolve()
        {
            Obj.IsCommit = false;
        }
    }
}
