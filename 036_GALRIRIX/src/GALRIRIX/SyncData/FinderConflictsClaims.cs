/*
 * Shared helpers for claim-related conflict finders: table and column names for claims, history,
 * pawns and registry entries, and IsConflict, which checks whether a row's link to another row
 * points back to it.
 */
using DbSync;

namespace GALRIRIX.SyncData {
	public abstract class FinderConflictsClaims: FinderConflicts{
		protected const string CLAIM_ID = "claim_id";
		protected const string HIST_ID = "hist_id";
		protected const string REGISTRY_ID = "registry_id";
		protected const string PAWN_ID = "pawn_id";
		protected const string PREV_ID = "prev_id";
		protected const string NEXT_ID = "next_id";
		protected const string TABLE_CLAIM = "creditorclaim";
		protected const string TABLE_HIST = "creditorclaimhistory";
		protected const string TABLE_REGISTRY = "creditorregistry";
		protected const string TABLE_PAWN = "creditorclaimpawn";

		protected string[] Tables = new[] {TABLE_CLAIM, TABLE_HIST, TABLE_PAWN, TABLE_REGISTRY};

		#region .Methods
		public FinderConflictsClaims() {}
		internal FinderConflictsClaims(SyncEngine master) : base(master) {}
		#endregion

		/// <summary>
		/// With a non-null, non-DBNull child value, builds a link from it and looks for the linked
		/// row among the engine's changed rows, then in the master database. It gives true only if
		/// a row is found and its parent column differs from this row's id. Example: id 5, next_id
		/// 7, found row's prev_id 6 gives true; prev_id 5 gives false.
		/// </summary>
		protected bool IsConflict(ObjectSync obj, string field_id, string field_parent, string field_child) {
			var row = obj.Row.Row;
			var valChild = row[field_child];
			if (valChild != null && !(valChild is System.DBNull)) {
				var valId = row[field_id];
				var link = new LinkObject(obj.Table, new[] { field_child }, new[] { new FieldValue(field_id, valChild) });
				var r = Master.FindInsertedRow(Master.ListObjectsChanges, link);
				if (r == null) r = Master.FindMasterRow(Master.MasterDb, link);
				if (r != null) {
					var valParent = r[field_parent];
					if (!valId.Equals(valParent)) {
						return true;
					}
				}
			}
			return false;
		}
	}
}
