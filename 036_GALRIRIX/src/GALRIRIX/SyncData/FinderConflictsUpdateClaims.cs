/*
 * Checks committed updates in the claim-related tables for link clashes in two stages. First, each
 * changed previous or next link that already had a value before the change yields a
 * ConflictInsertClaim. A row that had both links set and changed both yields two. Only if that
 * stage finds nothing does it run IsConflict in both directions for the table's id field, adding
 * at most one ConflictUpdateClaim. Tables outside the switch yield null.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using DbSync;

namespace GALRIRIX.SyncData
{
    public class FinderConflictsUpdateClaims : FinderConflictsClaims
    {
        public FinderConflictsUpdateClaims() { }

        internal FinderConflictsUpdateClaims(SyncEngine master)
            : base(master)
        {
        }

        protected override bool IsCheckObject(ObjectSync obj)
        {
            // Accepts only tables whose name matches an entry of Tables, ignoring case.
            return obj.IsUpdate && obj.IsCommit && Tables.Count(t => obj.Table.TableName.CompareNoCase(t)) > 0;
        }

        protected override List<Conflict> Find(ObjectSync obj)
        {
            switch (obj.Table.TableName.ToLower())
            {
                case TABLE_CLAIM: return Find(obj, CLAIM_ID);
                case TABLE_HIST: return Find(obj, HIST_ID);
                case TABLE_PAWN: return Find(obj, PAWN_ID);
                case TABLE_REGISTRY: return Find(obj, REGISTRY_ID);
                default: return null;
            }
        }

        protected List<Conflict> Find(ObjectSync obj, string field_id)
        {
            List<Conflict> list_conflicts = new List<Conflict>();

            RowSyncUpdate row = obj.Row as RowSyncUpdate;

            // Walks the columns this update changes and compares their names ignoring case.
            foreach (var item in row.ChangeFields)
            {
                if (item.ChangeColumn.Name.CompareNoCase(PREV_ID))
                {
                    // Setting a link that was null before raises nothing here. Overwriting an
                    // existing link does raise a conflict.
                    if (!IsNull(row.RowOld[PREV_ID]))
                    {
                        list_conflicts.Add(new ConflictInsertClaim(Master, obj));
                    }
                }
                else if (item.ChangeColumn.Name.CompareNoCase(NEXT_ID))
                {
                    if (!IsNull(row.RowOld[NEXT_ID]))
                    {
                        list_conflicts.Add(new ConflictInsertClaim(Master, obj));
                    }
                }
            }

            // The IsConflict checks run only when no link overwrite was found.
            if (list_conflicts.Count == 0)
            {
                if (IsConflict(obj, field_id, NEXT_ID, PREV_ID))
                {
                    list_conflicts.Add(new ConflictUpdateClaim(Master, obj));
                }
                else if (IsConflict(obj, field_id, PREV_ID, NEXT_ID))
                {
                    list_conflicts.Add(new ConflictUpdateClaim(Master, obj));
                }
            }

            return list_conflicts;
        }

        /// <summary>
        /// Database nulls come back as DBNull, so both forms count as empty.
        /// </summary>
        bool IsNull(object val)
        {
            return val == null || val is DBNull;
        }
    }
}
