using System;
using System.Collections;
using System.Windows.Forms;

namespace GALRIRIX.Merger
{
	/// <summary>
	/// How a conflict between an object in the base (Old) and an imported one (New) is resolved.
	/// The second names are the ones the importers use.
	/// </summary>
	public enum ConflictDecision
	{
		Conflicted = 0,
		Merge,
		Add,
		Ignore,
		Undecided = Conflicted,
		TakeThis = Merge,
		Both = Add,
		DropThis = Ignore
	}

	/// <summary>
	/// One field of the compared objects: reads and writes it as text.
	/// </summary>
	public interface IFieldSpecifier
	{
		string ReadableGroupName { get; }
		string ReadableName { get; }
		string Name { get; }
		bool CanBeEditedInPlace { get; }
		bool IsKeyField { get; }
		Control CreateEditor();
		string GetValue(object o);
		void SetValue(object o, string txt);
	}

	/// <summary>
	/// The old, new and merged objects with the fields they are compared on.
	/// </summary>
	public interface IObjectValues
	{
		object Old { get; }
		object New { get; }
		object Merged { get; }
		IFieldSpecifier[] Fields { get; }
	}

	public class ObjectValues : IObjectValues
	{
		public object m_Old;
		public object m_New;
		public object m_Merged;
		public IFieldSpecifier[] m_Fields;

		public ObjectValues(object Old, object New, object Merged, IFieldSpecifier[] fields)
		{
			m_Old = Old;
			m_New = New;
			m_Merged = Merged;
			m_Fields = fields;
		}

		public object Old { get { return m_Old; } }
		public object New { get { return m_New; } }
		public object Merged { get { return m_Merged; } }
		public IFieldSpecifier[] Fields { get { return m_Fields; } }

		/// <summary>
		/// Equal when every field reads the same text on both objects.
		/// </summary>
		public static bool AreEqual(object o1, object o2, IFieldSpecifier[] fields)
		{
			foreach (IFieldSpecifier spec in fields)
				if (spec.GetValue(o1) != spec.GetValue(o2))
					return false;
			return true;
		}

		/// <summary>
		/// Each merged field takes the old value, or the new one where the old is empty.
		/// </summary>
		public void MergeBasedOnOld()
		{
			foreach (IFieldSpecifier spec in m_Fields)
				spec.SetValue(m_Merged, Prefer(spec.GetValue(m_Old), spec.GetValue(m_New)));
		}

		/// <summary>
		/// Each merged field takes the new value, or the old one where the new is empty.
		/// </summary>
		public void MergeBasedOnNew()
		{
			foreach (IFieldSpecifier spec in m_Fields)
				spec.SetValue(m_Merged, Prefer(spec.GetValue(m_New), spec.GetValue(m_Old)));
		}

		internal static string Prefer(string first, string second)
		{
			return string.IsNullOrEmpty(first) ? (second ?? "") : first;
		}
	}

	/// <summary>
	/// One row of the field table: a field's old, new and merged text; Merged writes through to
	/// the merged object.
	/// </summary>
	public class FieldValues
	{
		private IObjectValues m_Values;
		private IFieldSpecifier m_Spec;

		public FieldValues(IObjectValues values, IFieldSpecifier spec)
		{
			m_Values = values;
			m_Spec = spec;
		}

		public string Name
		{
			get
			{
				return string.IsNullOrEmpty(m_Spec.ReadableGroupName) ? m_Spec.ReadableName
					: m_Spec.ReadableGroupName + ": " + m_Spec.ReadableName;
			}
		}

		public string Old { get { return m_Spec.GetValue(m_Values.Old) ?? ""; } }
		public string New { get { return m_Spec.GetValue(m_Values.New) ?? ""; } }

		public string Merged
		{
			get { return m_Spec.GetValue(m_Values.Merged); }
			set { m_Spec.SetValue(m_Values.Merged, value); }
		}

		public bool IsKeyField()
		{
			return m_Spec.IsKeyField;
		}

		public IFieldSpecifier GetSpecifier()
		{
			return m_Spec;
		}
	}

	/// <summary>
	/// The rows of the field table, less those the view settings hide. Rows whose old and new
	/// values both are set and differ are always shown.
	/// </summary>
	public class ObjectValuesWithFilteredFields
	{
		public bool m_ShowOldEmpty = true;
		public bool m_ShowNewEmpty = true;
		public bool m_ShowBothEmpty = true;
		public bool m_ShowBothEqual = true;
		private IObjectValues m_Values;

		public ObjectValuesWithFilteredFields(IObjectValues values)
		{
			m_Values = values;
		}

		public IList Fields
		{
			get
			{
				ArrayList result = new ArrayList();
				foreach (IFieldSpecifier spec in m_Values.Fields)
				{
					FieldValues fv = new FieldValues(m_Values, spec);
					bool oldEmpty = fv.Old == "";
					bool newEmpty = fv.New == "";
					if (oldEmpty && newEmpty ? m_ShowBothEmpty
						: oldEmpty ? m_ShowOldEmpty
						: newEmpty ? m_ShowNewEmpty
						: fv.Old != fv.New || m_ShowBothEqual)
						result.Add(fv);
				}
				return result;
			}
		}

		/// <summary>
		/// Fills every merged field, shown or not: the old value, or the new one where the old is
		/// empty.
		/// </summary>
		public void DefaultMerge()
		{
			foreach (IFieldSpecifier spec in m_Values.Fields)
			{
				FieldValues fv = new FieldValues(m_Values, spec);
				fv.Merged = ObjectValues.Prefer(fv.Old, fv.New);
			}
		}
	}
}
