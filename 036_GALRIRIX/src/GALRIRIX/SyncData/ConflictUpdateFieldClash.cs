/*
 * Resolves a field clash by removing the clashing columns, matched by name, from the replica
 * update, so only the other fields are written.
 */
using DbSync;

namespace GALRIRIX.SyncData

{
    public class ConflictUpdateFieldClash : Conflict
    {
        public FieldChange[] Changes { get; protected set; }

        internal ConflictUpdateFieldClash(SyncEngine master, ObjectSync obj, FieldChange[] changes)
            : base(master, obj)
        {
            Changes = changes;
        }

        public override void Resolve()
        {
            RowSyncUpdate row = Obj.Row as RowSyncUpdate;

            foreach (FieldChange change in Changes)
            {
                // Removes every entry with that column name, including duplicates.
                row.ChangeFields.RemoveAll(t => t.ChangeColumn.Name == change.ChangeColumn.Name);
            }

            // With nothing left to write, the update is not committed.
            if (row.ChangeFields.Count == 0)
            {
                Obj.IsCommit = false;
            }
        }
    }
}
