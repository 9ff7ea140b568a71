/*
 * Resolves an insert conflict by marking the object, and every replica change linked to it, as not
 * to be committed.
 */
using DbSync;

namespace GALRIRIX.SyncData {
	public class ConflictInsertClaim: Conflict {
		internal ConflictInsertClaim(SyncEngine master, ObjectSync obj) : base(master, obj) {}
		public override void Resolve() {
			Obj.IsCommit = false;
			foreach (var o in Master.ReplicaChanges) {
				if (o.IsLinked(Obj)) {
					o.IsCommit = false;
				}
			}
		}
	}
}
