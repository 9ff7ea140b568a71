/*
 * Builds and applies merge conflicts between a stored subject (legal or natural person) and an
 * imported one. Each constructor creates an empty merged subject of the stored subject's kind and
 * fills it from the stored subject through MergeBasedOnOld. It then sets Decision to DropThis when
 * every standard field matches between stored and imported, and to Undecided otherwise. Apply runs
 * a set of conflicts inside one transaction. For Both it adds a new person copied from the merged
 * data, and for TakeThis it hands the stored and merged subjects to a resolver. Subjects that are
 * added or resolved can be collected into a caller's list.
 */
namespace GALRIRIX.Economic.Subjects.Merger
{
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using ITransaction = GALRIRIX.BLL.ITransaction;
	using GALRIRIX.Economic.Subjects;
	using GALRIRIX.Economic.Subjects.Mock;
	using GALRIRIX.Economic.Import;
	using GALRIRIX.Merger;
	using System.Reflection;

	public class Conflict : GALRIRIX.Merger.Conflict
	{
		/// <summary>
		/// The merged subject is a fresh LegalPerson or NaturalPerson chosen from the runtime type
		/// of Old.
		/// </summary>
		public Conflict(ISubject Old, ISubject New)
			: this(Old, New, CreateByType(Old.GetType()))
		{
		}
		public Conflict(ISubject Old, ISubject New, ISubject Merged)
			: base(Old, New, Merged, StandardFieldSpecifiers.Get(Old))
		{
			MergeBasedOnOld();
			// The decision compares Old with New, not with the merged subject, so it must follow
			// the merge only to keep the object fully built.
			Decision = CalculateDecisionByComparing();
		}
		public Conflict(ISubject Old, ISubject New, GALRIRIX.Merger.IFieldSpecifier[] fieldSpecifiers)
			: base(Old, New, CreateByType(Old.GetType()), fieldSpecifiers)
		{
			MergeBasedOnOld();
			Decision = CalculateDecisionByComparing();
		}
		#region props
		new public ISubject m_Old
		{
			get
			{
				return (ISubject)base.m_Old;
			}
		}
		new public ISubject m_New
		{
			get
			{
				return (ISubject)base.m_New;
			}
			set
			{
				base.m_New = value;
			}
		}
		new public ISubject m_Merged
		{
			// Reading this property rewrites the merged subject's note, turning "Импортировано"
			// into "Обновлено", so every read changes the object. The note is no merge field, so a
			// merged subject without one first takes the imported subject's note.
			get
			{
				GALRIRIX.Economic.Import.INoteable merged = (ISubject)base.m_Merged;
				if (merged.Note == null)
					merged.Note = m_New.Note;
				if (merged.Note != null)
					merged.Note = merged.Note.Replace("Импортировано", "Обновлено");
				return (ISubject)base.m_Merged;
			}
			set
			{
				base.m_Merged = value;
			}
		}
		#endregion
		#region implementations
		override public string NameForList(object o)
		{
			ISubject p = (ISubject)o;
			return SubjectUtil.NameForList(p);
		}

		public GALRIRIX.Merger.ConflictDecision CalculateDecisionByComparing()
		{
			// Example: if every standard field gives the same string for both subjects, the result
			// is DropThis, and Apply later skips that conflict because it acts only on Both and
			// TakeThis.
			return (!AreEqual(m_Old, m_New))
				? ConflictDecision.Undecided
				: ConflictDecision.DropThis;
		}

		public static bool AreEqual(ISubject em1, ISubject em2)
		{
			// Specifiers come from em1 only, so em2 is read through em1's field set. The
			// comparison is by exact string value, two null values count as equal, and an empty
			// specifier set returns true.
			foreach (IFieldSpecifier specifier in StandardFieldSpecifiers.Get(em1))
			{
				string s1 = specifier.GetValue(em1);
				string s2 = specifier.GetValue(em2);
				if (s1 != s2)
					return false;
			}
			return true;
		}

		public static ISubject CreateByType(Type type)
		{
			// Any type implementing ILegalPerson yields a LegalPerson; every other type, including
			// one implementing neither interface, yields a NaturalPerson.
			if (typeof(ILegalPerson).IsAssignableFrom(type))
			{
				return new LegalPerson();
			}
			else
			{
				return new NaturalPerson();
			}
		}
		public static ISubject ResolveMerge(ITransaction t, ISubject old, ISubject merged)
		{
			((GALRIRIX.BLL.IEditable)old).StartEdit(t);
			SubjectUtil.CopyFromTo(merged, old);
			return old;
		}
		public static void MergeBasedOnNew(IEnumerable<Conflict> conflicts)
		{
			foreach (Conflict conflict in conflicts)
				conflict.MergeBasedOnNew();
		}
		public static void MergeBasedOnNewAndApply(IHome home, IEnumerable<Conflict> conflicts)
		{
			MergeBasedOnNewAndApply(home, conflicts, null, null);
		}
		public static void MergeBasedOnNewAndApply(IHome home, IEnumerable<Conflict> conflicts, GALRIRIX.Economic.Import.IResolver cresolver)
		{
			MergeBasedOnNewAndApply(home, conflicts, cresolver, null);
		}

		public static void MergeBasedOnNewAndApply(IHome home, IEnumerable<Conflict> conflicts, GALRIRIX.Economic.Import.IResolver cresolver, IList added)
		{
			// New values are merged first, then the decisions already on each conflict choose what
			// Apply does with the result.
			MergeBasedOnNew(conflicts);
			Apply(home, conflicts, cresolver, added);
		}

		public static void Apply(IHome home, IEnumerable conflicts)
		{
			Apply(home, conflicts, null, null);
		}

		public static void Apply(IHome home, IEnumerable conflicts, IResolver cresolver)
		{
			Apply(home, conflicts, cresolver, null);
		}

		/// <param name="conflicts">Object should have &amp;IEnumerabe&amp; interface inheritance
		/// with elements of type &amp;GALRIRIX.Economic.Subjects.Merger.Conflict&amp;
		/// </param>
		public static void Apply(IHome home, IEnumerable conflicts, IResolver cresolver, IList added)
		{
			// A single transaction covers every conflict and is committed only after the loop, so
			// an exception inside the loop leaves Commit uncalled.
			ITransaction t = home.StartTransaction();
			foreach (Conflict conflict in conflicts)
			{
				ISubject added_subj = null;
				// DropThis, Undecided and any other decision leave added_subj null and change
				// nothing.
				switch (conflict.Decision)
				{
					case ConflictDecision.Both:
						// The kind is taken from the stored subject's Type property, so the added
						// person matches the stored subject and not the imported one.
						if (typeof(ILegalPerson).IsAssignableFrom(conflict.m_Old.Type))
						{
							added_subj = home.AddLegalPerson(t);
							((GALRIRIX.BLL.IEditable)added_subj).StartEdit(t);
							// Reading m_Merged runs its getter, which fills in and rewrites the
							// note before the copy.
							LegalPersonUtil.CopyFromTo((ILegalPerson)conflict.m_Merged, (ILegalPerson)added_subj);
							// Custom fields are prepared on the added subject only after its other
							// fields have been copied.
							TransactionWriter.PrepareCustomFields(added_subj as ICustomFields, home);
						}
						else
						{
							added_subj = home.AddNaturalPerson(t);
							((GALRIRIX.BLL.IEditable)added_subj).StartEdit(t);
							NaturalPersonUtil.CopyFromTo((INaturalPerson)conflict.m_Merged, (INaturalPerson)added_subj);
							TransactionWriter.PrepareCustomFields(added_subj as ICustomFields, home);
						}
						break;
					case ConflictDecision.TakeThis:
						// Without a caller's resolver, the shared DefaultResover copies merged
						// into old.
						added_subj = (ISubject)(cresolver ?? DefaultResover.Instance).ResolveMerge(t, conflict.m_Old, conflict.m_Merged);
						break;
				}
				// Both and TakeThis give a subject; it is recorded only when the caller supplied a
				// list.
				if (added_subj != null)
					if (added != null)
						added.Add(added_subj);
			}
			t.Commit();
		}

		public class DefaultResover : GALRIRIX.Economic.Import.IResolver
		{
			public GALRIRIX.Economic.Import.IEconomicItem ResolveMerge(ITransaction t, IEconomicItem old, IEconomicItem merged)
			{
				return Conflict.ResolveMerge(t, (ISubject)old, (ISubject)merged);
			}
			static IResolver m_Instance;
			public static IResolver Instance
			{
				get
				{
					if (m_Instance == null)
					{
						m_Instance = new DefaultResover();
					}
					return m_Instance;
				}
			}
		}
	}
	
	#endregion
}
