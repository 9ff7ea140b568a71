/*
 * Provides IFieldSpecifier implementations that read and write one named string member of an
 * object and supply the editor control for it. SimpleStringFieldSpecifier finds the member by
 * reflection, trying a public property first and then a public field. Its subclasses only mark it
 * as a key field, or give a larger multi-line editor that reports it cannot be edited in place.
 * AChildFieldSpecifier forwards every call to an inner specifier after mapping the object to a
 * child through the abstract GetChild, and supplies only its own group name.
 * BufferedFieldSpecifier keeps one object's value in memory so that edits stay pending until
 * SaveData writes them back.
 */
using System;
using System.Windows.Forms;

namespace GALRIRIX.Merger
{
	public abstract class AChildFieldSpecifier : IFieldSpecifier
	{
		private string m_ReadableGroupName;
		private IFieldSpecifier m_FieldSpecifier;

		public static IFieldSpecifier PrepareFields;

		/// <summary>
		/// Maps the object given to GetValue and SetValue to the object the inner specifier
		/// actually reads and writes.
		/// </summary>
		public abstract object GetChild(object o);

		public AChildFieldSpecifier(string rgn, IFieldSpecifier spec)
		{
			m_ReadableGroupName = rgn;
			m_FieldSpecifier = spec;
		}
		public Control CreateEditor()
		{
			return m_FieldSpecifier.CreateEditor();
		}

		public string GetValue(object o)
		{
			return m_FieldSpecifier.GetValue(GetChild(o));
		}

		public void SetValue(object o, string txt)
		{
			m_FieldSpecifier.SetValue(GetChild(o), txt);
		}

		public string ReadableGroupName
		{
			get {return m_ReadableGroupName;}
		}

		public string ReadableName
		{
			get {return m_FieldSpecifier.ReadableName;}
		}

		public string Name
		{
			get {return m_FieldSpecifier.Name;}
		}

		public bool CanBeEditedInPlace
		{
			get {return m_FieldSpecifier.CanBeEditedInPlace;}
		}

		public bool IsKeyField {get {return m_FieldSpecifier.IsKeyField;}}
	}

	public class SimpleStringFieldSpecifier : IFieldSpecifier
	{
		/// <summary>
		/// Stays false unless it is set, as KeyStringFieldSpecifier does in its constructor.
		/// Because the field is public, callers can also change it.
		/// </summary>
		public bool m_IsKeyField;
		public string m_ReadableGroupName;
		public string m_ReadableName;
		public string m_Name;
		public string ReadableGroupName
		{
			get {return m_ReadableGroupName;}
		}

		public string ReadableName
		{
			get {return m_ReadableName;}
		}

		public string Name
		{
			get {return m_Name;}
		}
		public SimpleStringFieldSpecifier(string rgn, string rn, string n)
		{
            m_ReadableGroupName = rgn;
			m_ReadableName = rn;
			m_Name = n;
		}
		

		/// <summary>
		/// A property is tried before a field, so if both share the name, the property is used. If
		/// neither exists, fld is null and reading it throws. A member whose value is not a string
		/// makes the cast throw.
		/// </summary>
		public string GetValue(object o)
		{
			System.Type t = o.GetType();
			System.Reflection.PropertyInfo pr;
			pr = t.GetProperty(m_Name);
			if (pr != null)
				return (string)pr.GetValue(o,null);
			System.Reflection.FieldInfo fld;
			fld = t.GetField(m_Name);
			return (string)fld.GetValue(o);
		}

		/// <summary>
		/// Resolves the member in the same order as GetValue and passes the text through
		/// unconverted, so the member must accept a string.
		/// </summary>
		public void SetValue(object o, string txt)
		{
			System.Type t = o.GetType();
			System.Reflection.PropertyInfo pr;
			pr = t.GetProperty(m_Name);
			if (pr != null)
			{
				pr.SetValue(o,txt,null);
				return;
			}
			System.Reflection.FieldInfo fld;
			fld = t.GetField(m_Name);
			fld.SetValue(o,txt);
		}

		public virtual Control CreateEditor()
		{
			return new TextBox();
		}

		public virtual bool CanBeEditedInPlace
		{
			get {return true;}
		}

		public bool IsKeyField {get {return m_IsKeyField;}}

	}

	public class KeyStringFieldSpecifier : SimpleStringFieldSpecifier
	{
		public KeyStringFieldSpecifier(string rgn, string rn, string n)
			: base(rgn,rn,n)
		{
			m_IsKeyField = true;
		}
	}

	public class MultiLineStringFieldSpecifier : SimpleStringFieldSpecifier
	{
		public MultiLineStringFieldSpecifier(string rgn, string rn, string n)
			: base(rgn,rn,n)
		{
		}
		public override Control CreateEditor()
		{
			TextBox t = new TextBox();
			System.Drawing.Size s = t.Size;
			// Scales the default TextBox size, doubling the width and multiplying the height by
			// five. For example, 100x20 becomes 200x100.
			t.Size = new System.Drawing.Size(s.Width * 2, s.Height * 5);
			t.ScrollBars = ScrollBars.Both;
			t.WordWrap = false;
			t.AcceptsReturn = true;
			t.AcceptsTab = true;
			t.Multiline = true;
			return t;
		}
		public override bool CanBeEditedInPlace
		{
			get {return false;}
		}

	}

	/// <summary>
	/// Reads and stores the value of one object at construction. GetValue and SetValue on that same
	/// object work only on the stored text; any other object goes straight to the wrapped
	/// specifier.
	/// </summary>
	public class BufferedFieldSpecifier : IFieldSpecifier
	{
		IFieldSpecifier m_FieldSpecifier;
		Object		m_Object;
		string		m_Txt;
		public BufferedFieldSpecifier(IFieldSpecifier spec, Object o)
		{
			Init(spec, o);
		}
		void Init(IFieldSpecifier spec, Object o)
		{
			m_FieldSpecifier = spec;
			m_Object = o;
			m_Txt = m_FieldSpecifier.GetValue(m_Object);
		}
		/// <summary>
		/// Writes the stored text through the wrapped specifier, even if it was never changed. It
		/// can be called more than once.
		/// </summary>
		public void SaveData()
		{
			m_FieldSpecifier.SetValue(m_Object,m_Txt);
		}
		public string ReadableGroupName
		{
			get {return m_FieldSpecifier.ReadableGroupName;}
		}

		public string ReadableName
		{
			get {return m_FieldSpecifier.ReadableName;}
		}

		public string Name
		{
			get {return m_FieldSpecifier.Name;}
		}

		public bool IsKeyField {get {return m_FieldSpecifier.IsKeyField;}}

		public bool CanBeEditedInPlace
		{
			get {return m_FieldSpecifier.CanBeEditedInPlace;}
		}

		public string GetValue(object o)
		{
			// Compares references, so a distinct but equal object is not served from the buffer.
			if (o == m_Object)
				return m_Txt;
			return m_FieldSpecifier.GetValue(o);
		}

		public void SetValue(object o, string txt)
		{
			if (o == m_Object)
				m_Txt = txt;
			else
				m_FieldSpecifier.SetValue(o,txt);
		}

		public Control CreateEditor()
		{
			return m_FieldSpecifier.CreateEditor();
		}

	}
}
