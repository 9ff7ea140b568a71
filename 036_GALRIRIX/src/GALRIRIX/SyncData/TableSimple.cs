/*
 * Holds small descriptors used by the sync objects: a table name with its key column names, and a
 * link from a parent row to a child table. LinkObject pairs KeysParent and KeysChild by index, as
 * ObjectSync.ChangeLinked uses them, so both arrays must have the same length and order.
 */
namespace GALRIRIX.SyncData
{
    public class TableSimple
    {
        public string TableName { get; protected set; }

        public string[] Keys { get; protected set; }
        //--------------
        public TableSimple(string table_name, string[] keys)
        {
            TableName = table_name;
            Keys = keys;
        }

        public override string ToString() { return TableName; }
    }


    public class LinkObject
    {
        public TableSimple Table { get; protected set; }

        public string[] KeysParent { get; protected set; }

        public FieldValue[] KeysChild { get; protected set; }
        //--------------
        public LinkObject(TableSimple table, string[] keys_parent, FieldValue[] keys_child)
        {
            Table = table;
            KeysParent = keys_parent;
            KeysChild = keys_child;
        }

        public override string ToString() { return "Link " + Table.TableName; }
    }
}
