/*
 * Base for conflict searches: Find() walks the engine's changed objects, lets the subclass filter
 * them with IsCheckObject, and gathers the conflicts each per-object Find returns, skipping null
 * results. Master must be set before Find() is called.
 */
using System.Collections.Generic;
using DbSync;

namespace GALRIRIX.SyncData {
	public abstract class FinderConflicts {
		private SyncEngine master;

		protected abstract bool IsCheckObject(ObjectSync obj);

		protected abstract List<Conflict> Find(ObjectSync obj);
		
		internal SyncEngine Master {
			get { return master; }
			set { master = value; }
		}

		#region .Methods

		public FinderConflicts() {
		}

		internal FinderConflicts(SyncEngine master) {
			Master = master;
		}

		public List<Conflict> Find() {
			var et = new List<Conflict>();
			foreach (var obj in Master.ListObjectsChanges) {
				if (IsCheckObject(obj)) {
					var l = Find(obj);
					if (l != null) {
						et.AddRange(l);
					}
				}
			}
			return et;
		}

		#endregion
	}
}
