using System;

namespace GALRIRIX.Merger
{
	/// <summary>
	/// An imported object (New) that clashes with one in the base (Old), with the decision taken
	/// on it. The list of conflicts binds its names and decision text.
	/// </summary>
	public class Conflict : ObjectValues
	{
		public delegate void Resolve(Conflict conflict);

		private ConflictDecision m_Decision = ConflictDecision.Conflicted;

		public Conflict(object Old, object New, object Merged, IFieldSpecifier[] fields)
			: base(Old, New, Merged, fields)
		{
		}

		public ConflictDecision Decision
		{
			get { return m_Decision; }
			set { m_Decision = value; }
		}

		public virtual string NameForList(object o)
		{
			return o == null ? "" : o.ToString();
		}

		public string OldObjectName { get { return NameForList(Old); } }
		public string MergedObjectName { get { return NameForList(Merged); } }

		public string DecisionText
		{
			get
			{
				switch (m_Decision)
				{
					case ConflictDecision.Merge: return "Объединить";
					case ConflictDecision.Add: return "Добавить новый";
					case ConflictDecision.Ignore: return "Игнорировать";
					default: return "Не разрешён";
				}
			}
		}

		public static void sAddNew(Conflict conflict)
		{
			conflict.Decision = ConflictDecision.Add;
		}

		public static void sIgnore(Conflict conflict)
		{
			conflict.Decision = ConflictDecision.Ignore;
		}

		public static void sMergeBasedOnOld(Conflict conflict)
		{
			conflict.MergeBasedOnOld();
			conflict.Decision = ConflictDecision.Merge;
		}

		public static void sMergeBasedOnNew(Conflict conflict)
		{
			conflict.MergeBasedOnNew();
			conflict.Decision = ConflictDecision.Merge;
		}
	}

	/// <summary>
	/// A conflict seen through buffered fields: edits of the merged object stay here until
	/// SaveData writes them to it.
	/// </summary>
	public class ConflictBuffer : IObjectValues
	{
		private Conflict m_Conflict;
		private BufferedFieldSpecifier[] m_Fields;
		public ConflictDecision Decision;

		public ConflictBuffer(Conflict conflict)
		{
			m_Conflict = conflict;
			Decision = conflict.Decision;
			m_Fields = new BufferedFieldSpecifier[conflict.Fields.Length];
			for (int i = 0; i < m_Fields.Length; i++)
				m_Fields[i] = new BufferedFieldSpecifier(conflict.Fields[i], conflict.Merged);
		}

		public object Old { get { return m_Conflict.Old; } }
		public object New { get { return m_Conflict.New; } }
		public object Merged { get { return m_Conflict.Merged; } }
		public IFieldSpecifier[] Fields { get { return m_Fields; } }

		public void SaveData()
		{
			foreach (BufferedFieldSpecifier spec in m_Fields)
				spec.SaveData();
		}
	}
}
