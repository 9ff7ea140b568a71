/*
 * Holds the rows to insert, delete and update from one table comparison.
 */
namespace DbSync
{
	class DiffSet
	{
		public GALRIRIX.SyncData.RowSyncInsert[] Insert { get; set; }

		public GALRIRIX.SyncData.RowSyncDelete[] Delete { get; set; }

		public GALRIRIX.SyncData.RowSyncUpdate[] Update { get; set; }
	}
}
