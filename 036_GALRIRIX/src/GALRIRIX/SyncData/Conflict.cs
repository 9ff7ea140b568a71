/*
 * Base for a sync conflict tied to one changed object. Constructing one adds it to that object's
 * Conflicts list, and subclasses define Resolve.
 */
using DbSync;

namespace GALRIRIX.SyncData {
	public abstract class Conflict {
		private SyncEngine master;
		public ObjectSync Obj { get; protected set; }

		internal SyncEngine Master {
			get { return master; }
			set { master = value; }
		}

		#region .Methods

		internal Conflict(SyncEngine master, ObjectSync obj) {
			Master = master;
			Obj = obj;
			Obj.Conflicts.Add(this);
		}

		public abstract void Resolve();

		#endregion
	}
}
