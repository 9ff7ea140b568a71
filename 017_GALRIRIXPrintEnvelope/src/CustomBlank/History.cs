/*
 * Keeps one shared undo log of property edits, grouped into revisions. Each edit stores only the
 * target, the property name and its old value. Rollback drops the newest non-empty revision and
 * restores its old values through reflection.
 */
using System.Collections.Generic;
using System.Reflection;

namespace GALRIRIX.PrintEnvelope.CustomBlank
{
	/// <summary>
	/// История правок бланка для отката (Ctrl+Z): правки свойств собираются в ревизии,
	/// Rollback возвращает прежние значения последней ревизии.
	/// </summary>
	public class History
	{
		private static readonly History instance = new History();
		private readonly List<List<HistoryItem>> revisions = new List<List<HistoryItem>>();
		private bool rollingBack;

		public static History Instance { get { return instance; } }

		public void BeginRevision()
		{
			// An empty trailing revision is reused, so repeated BeginRevision calls without edits
			// add no empty groups.
			if (revisions.Count == 0 || revisions[revisions.Count - 1].Count > 0)
				revisions.Add(new List<HistoryItem>());
		}

		public void AddHistoryItem(object target, string property, object oldValue, object newValue)
		{
			// Setters run by Undo may report their own change here; recording it would put the
			// undo itself into the history.
			if (rollingBack) return;
			if (revisions.Count == 0) revisions.Add(new List<HistoryItem>());
			revisions[revisions.Count - 1].Add(new HistoryItem(target, property, oldValue));
		}

		public void Rollback()
		{
			// Empty revisions are discarded first, so Rollback always undoes a real edit when one
			// exists.
			while (revisions.Count > 0 && revisions[revisions.Count - 1].Count == 0)
				revisions.RemoveAt(revisions.Count - 1);
			if (revisions.Count == 0) return;
			List<HistoryItem> last = revisions[revisions.Count - 1];
			revisions.RemoveAt(revisions.Count - 1);
			rollingBack = true;
			try
			{
				// Reverse order matters: edits 1→2 then 2→3 of one property store 1 and 2, and
				// undoing them last-first leaves 1.
				for (int i = last.Count - 1; i >= 0; i--)
					last[i].Undo();
			}
			finally
			{
				rollingBack = false;
			}
		}

		private class HistoryItem
		{
			private readonly object target;
			private readonly string property;
			private readonly object oldValue;

			public HistoryItem(object target, string property, object oldValue)
			{
				this.target = target;
				this.property = property;
				this.oldValue = oldValue;
			}

			public void Undo()
			{
				PropertyInfo p = target.GetType().GetProperty(property, BindingFlags.Public | BindingFlags.Instance);
				// A property that cannot be found as public, or has no setter, is skipped without
				// error.
				if (p != null && p.CanWrite) p.SetValue(target, oldValue, null);
			}
		}
	}
}
