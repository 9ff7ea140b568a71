/*
 * Checks committed inserts into the claim-related tables for clashes in their previous and next
 * links. Find picks the id field for the table. It then runs IsConflict in both link directions,
 * and a clash in either direction gives one ConflictInsertClaim.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using DbSync;

namespace GALRIRIX.SyncData
{
    public class FinderConflictsInsertClaims : FinderConflictsClaims
    {
        public FinderConflictsInsertClaims() { }

        internal FinderConflictsInsertClaims(SyncEngine master)
            : base(master)
        {
        }

        protected override bool IsCheckObject(ObjectSync obj)
        {
            // Accepts only tables whose name matches an entry of Tables, ignoring case.
            return obj.IsInsert && obj.IsCommit && Tables.Count(t => obj.Table.TableName.CompareNoCase(t)) > 0;
        }

        protected override List<Conflict> Find(ObjectSync obj)
        {
            // The name is lowercased before matching, so the case labels only match lowercase
            // constants.
            switch (obj.Table.TableName.ToLower())
            {
                case TABLE_CLAIM: return Find(obj, CLAIM_ID);
                case TABLE_HIST: return Find(obj, HIST_ID);
                case TABLE_PAWN: return Find(obj, PAWN_ID);
                case TABLE_REGISTRY: return Find(obj, REGISTRY_ID);
                // Tables not handled here yield null rather than an empty list.
                default: return null;
            }
        }

        protected List<Conflict> Find(ObjectSync obj, string field_id)
        {
            List<Conflict> list_conflicts = new List<Conflict>();

            // The second direction is tried only when the first finds nothing, so there is at most
            // one conflict per object.
            if (IsConflict(obj, field_id, NEXT_ID, PREV_ID))
            {
                list_conflicts.Add(new ConflictInsertClaim(Master, obj));
            }
            else if (IsConflict(obj, field_id, PREV_ID, NEXT_ID))
            {
                list_conflicts.Add(new ConflictInsertClaim(Master, obj));
            }

            return list_conflicts;
        }
    }
}
