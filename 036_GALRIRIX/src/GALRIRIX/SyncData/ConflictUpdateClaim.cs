/*
 * Resolves a claim-update conflict by withholding the update and every replica change that
 * IsLinked reports as linked to it.
 */
using DbSync;

namespace GALRIRIX.SyncData
{
    public class ConflictUpdateClaim : Conflict
    {
        internal ConflictUpdateClaim(SyncEngine master, ObjectSync obj)
            : base(master, obj)
        {
        }

        public override void Resolve()
        {
            Obj.IsCommit = false;

            foreach (var item in Master.ReplicaChanges)
            {
                if (item.IsLinked(Obj))
                {
                    item.IsCommit = false;
                }
            }
        }
    }
}
