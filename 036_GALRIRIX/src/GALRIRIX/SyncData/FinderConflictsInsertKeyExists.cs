/*
 * Finds committed inserts whose key values already identify a row in the master table. The primary
 * keys are checked first. Then each additional key set listed in the master's table info is
 * checked, with the table name matched ignoring case. Every key set that hits an existing row adds
 * its own ConflictInsertKeyExists, so one insert can produce several conflicts.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using DbSync;
using SchemaRelations;

namespace GALRIRIX.SyncData
{
    public class FinderConflictsInsertKeyExists : FinderConflicts
    {
        internal FinderConflictsInsertKeyExists(SyncEngine master)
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

            TableGateway table = Master.MasterDb.FindTable(obj.Table.TableName);
            
            AddKeyConflicts(list_conflicts, table, obj, obj.Keys);

            // No table info, or no additional keys, means only the primary keys are checked.
            TableInfo info = Master.MasterDb.ListTableInfo.FirstOrDefault(t => string.Compare(t.Name, obj.Table.TableName, true) == 0);

            if (info != null && info.AdditionalKeys != null)
            {
                foreach (var k in info.AdditionalKeys)
                {
                    // Reads that key set's values from the inserted row.
                    FieldValue[] keys = TableGateway.ToFieldValues(obj.Row.Row, k);

                    AddKeyConflicts(list_conflicts, table, obj, keys);
                }
            }

            return list_conflicts;
        }

        internal void AddKeyConflicts(List<Conflict> list_conflicts, TableGateway table, ObjectSync obj, FieldValue[] keys)
        {
            // A key set with any null or DBNull value is skipped. For example, an additional key
            // (a, b) with b null is never looked up.
            if (keys.Count(k => k.Value == null || k.Value is DBNull) > 0)
            {
                return;
            }

            // Any match means the insert would duplicate an existing master row.
            DataRow row = table.FindRowByValues(keys);

            if (row != null)
            {
                list_conflicts.Add(new ConflictInsertKeyExists(Master, obj, row));
            }
        }
        
    }
}
