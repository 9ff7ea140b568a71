/*
 * SubTypeFieldSpecifier and CustomFieldSpecifier read and write values on merged objects as text.
 * SubTypeFieldSpecifier walks a path of ITreeChild steps by reflection, putting each step's IsNull
 * default into empty lists and null values as it goes. It then returns the last value as a string,
 * or parses text back into the last property's type. Its editor applies the optional
 * IFormatTextBox length, read-only and validation settings. CustomFieldSpecifier reads and writes
 * a named entry in an object's ICustomFields collection, adding an entry when none has the name.
 */
using System;
using System.Windows.Forms;
using System.Reflection;
using System.Collections;

using GALRIRIX.Merger;
using GALRIRIX.Common;

namespace GALRIRIX.Economic.Subjects.Merger
{
    public class SubTypeFieldSpecifier : IFieldSpecifier
    {
        public string Name
        {
            // The name is always empty; the path held in m_Tree, not this name, locates the value.
            get { return string.Empty; }
        }

        /// <summary>
        /// Path from the root object to the value; GetValue and SetValue read m_Tree[0]
        /// unconditionally, so the path needs at least one step.
        /// </summary>
        private ITreeChild[] m_Tree;
        private IFormatTextBox m_Format;

        private ValidationContext m_ValidationContext;

        public string ReadableGroupName { get; private set; }
        public string ReadableName { get; private set; }

        public SubTypeFieldSpecifier ( string rgn, string rn, ITreeChild[] tree, IFormatTextBox format )
        {
            ReadableGroupName = rgn;
            ReadableName = rn;

            m_Tree = tree;
            m_Format = format;

            // Every specifier takes the one static context from FormatTextBox and calls Initialize
            // on it, so constructing a specifier acts on a context that all instances share.
            m_ValidationContext = FormatTextBox.ValidationContextInstance;
            m_ValidationContext.Initialize ();
        }

        #region IFieldSpecifier Members

        public bool CanBeEditedInPlace
        {
            get { return false; }
        }

        public Control CreateEditor ()
        {
            TextBox result = new TextBox ();

            // With a null format the text box keeps its defaults; each setting is applied only
            // when its nullable value is present.
            if ( m_Format != null )
            {
                if ( m_Format.ReadOnly != null ) result.ReadOnly = m_Format.ReadOnly.Value;
                if ( m_Format.Length != null ) result.MaxLength = m_Format.Length.Value;
            }

            result.HandleCreated += new EventHandler ( result_HandleCreated );
            result.TextChanged += new EventHandler ( result_TextChanged );

            return result;
        }

        private void result_TextChanged ( object sender, EventArgs e )
        {
            // Starts validation on the shared context on every text change, before the format's
            // optional ValidateFunc runs with the editor as its argument.
            m_ValidationContext.StartValidation ();

            if ( m_Format != null && m_Format.ValidateFunc != null )
                m_Format.ValidateFunc.Invoke ( ( Control ) sender );
        }

        private void result_HandleCreated ( object sender, EventArgs e )
        {
            // MaxLength limits only typing, so text assigned before the handle exists is cut here;
            // with Length 5, "123456" becomes "12345".
            if ( m_Format != null )
            {
                TextBox result = ( TextBox ) sender;

                if ( m_Format.Length != null )
                    if ( result.Text.Length > m_Format.Length.Value )
                        result.Text = result.Text.Substring ( 0, m_Format.Length.Value );
            }
        }

        /// <summary>
        /// Reads property tree.Name of o by reflection and returns null when o is null; GetProperty
        /// returns null for an unknown name, so the GetValue call then throws.
        /// </summary>
        public object GetObject ( object o, ITreeChild tree )
        {
            if ( o == null ) return null;

            Type classType = o.GetType ();
            object oProperty = classType.GetProperty ( tree.Name ).GetValue ( o, null );
            object result;

            // For an indexed step the property must be an IList. Only an empty list is filled,
            // with Index+1 copies of IsNull; for Index 2, three entries are added, so element 2
            // exists.
            if ( tree.Index != null )
            {
                if ( ( oProperty as IList ).Count == 0 )
                {
                    for ( int i = 0; i < tree.Index.Value + 1; i++ )
                    {
                        ( oProperty as IList ).Add ( tree.IsNull );
                    }
                }

                result = ( oProperty as IList ) [tree.Index.Value];
            }
            else
                result = oProperty;

            // A null element or property is replaced by the IsNull default and read back. Reading
            // therefore writes defaults into the object, and the result stays null only if IsNull
            // is null.
            if ( result == null )
            {
                if ( tree.Index != null )
                {
                    ( oProperty as IList ) [tree.Index.Value] = tree.IsNull;
                    result = ( oProperty as IList ) [tree.Index.Value];
                }
                else
                {
                    classType.GetProperty ( tree.Name ).SetValue ( o, tree.IsNull, null );
                    result = classType.GetProperty ( tree.Name ).GetValue ( o, null );
                }
            }

            return result;
        }

        /// <summary>
        /// Chains GetObject along the whole path, so a read can add defaults to o; a present format
        /// Length cuts the text, e.g. Length 3 turns 12345 into "123".
        /// </summary>
        public string GetValue ( object o )
        {
            object result = GetObject ( o, m_Tree [0] );

            for ( int i = 1; i < m_Tree.Length; i++ )
            {
                result = GetObject ( result, m_Tree [i] );
            }

            if ( result != null )
            {
                if ( m_Format != null && m_Format.Length != null && result.ToString ().Length > m_Format.Length.Value )
                    return result.ToString ().Substring ( 0, m_Format.Length.Value );
                else
                    return result.ToString ();
            }
            else
                return string.Empty;
        }

        public bool IsKeyField
        {
            get { return false; }
        }

        /// <summary>
        /// Parse uses the current culture and throws on text it cannot read; strings pass through
        /// unchanged, and any other type yields null.
        /// </summary>
        private object TryParse ( Type type, string value )
        {
            if ( type == typeof ( DateTime ) )
                return ( DateTime? ) DateTime.Parse ( value );
            else if ( type == typeof ( int ) )
                return ( int? ) Int32.Parse ( value );
            else if ( type == typeof ( float ) )
                return ( float? ) float.Parse ( value );
            else if ( type == typeof ( double ) )
                return ( double? ) double.Parse ( value );
            else if ( type == typeof ( string ) )
                return value;
            else
                return null;
        }

        /// <summary>
        /// Walks to the object that owns the last step, then writes that step's property. If that
        /// step is Nullable, txt is parsed into the type of the property's current value, or of
        /// IsNull when the value is null; otherwise txt is stored as a plain string. For a path A,
        /// B with B Nullable and IsNull a DateTime, "01.02.2003" is stored as a DateTime.
        /// </summary>
        public void SetValue ( object o, string txt )
        {
            object tmp = GetObject ( o, m_Tree [0] );
            int index = 0;
            if ( m_Tree.Length > 1 )
            {
                index = 1;
                for ( ; index < m_Tree.Length - 1; index++ )
                {
                    tmp = GetObject ( tmp, m_Tree [index] );
                }

                // When the owner of the last step is null, nothing is written and no error is
                // raised.
                if ( tmp != null )
                    if ( ( m_Tree [index] ).Nullable )
                        tmp.GetType ().GetProperty ( ( m_Tree [index] ).Name ).SetValue
                            ( tmp, TryParse (
                                ( tmp.GetType ().GetProperty ( ( m_Tree [index] ).Name ).GetValue ( tmp, null ) ?? m_Tree [index].IsNull ).GetType (),
                                txt ), null );
                    else
                        tmp.GetType ().GetProperty ( ( m_Tree [index] ).Name ).SetValue ( tmp, txt, null );
            }
            else
            {
                // A one-step path always parses txt, using the type of the current value or of
                // IsNull when the value is null.
                object b = o.GetType ().GetProperty ( ( m_Tree [index] ).Name ).GetValue ( o, null );
                if ( b == null )
                    b = m_Tree[0].IsNull;
                o.GetType ().GetProperty ( ( m_Tree [0] ).Name ).SetValue ( o, TryParse ( b.GetType (), txt ), null );
            }
        }

        #endregion
    }

    /// <summary>
    /// Maps a field to a named entry of ICustomFields; the one-argument constructor uses the name
    /// as both Name and ReadableName.
    /// </summary>
    public class CustomFieldSpecifier : IFieldSpecifier
    {
        private string m_ReadableGroupName = "Пользовательское поле";
        private string m_Name = string.Empty;
        private string m_ReadableName = string.Empty;

        public bool CanBeEditedInPlace
        {
            get { return true; }
        }

        public bool IsKeyField
        {
            get { return false; }
        }

        public string Name
        {
            get { return m_Name; }
            set { m_Name = value; }
        }

        public string ReadableGroupName
        {
            get { return m_ReadableGroupName; }
            set { m_ReadableGroupName = value; }
        }

        public string ReadableName
        {
            get { return m_ReadableName; }
            set { m_ReadableName = value; }
        }

        public CustomFieldSpecifier () { }

        public CustomFieldSpecifier ( string name ) : this ()
        {
            this.Name = name;
            this.ReadableName = name;
        }

        public CustomFieldSpecifier ( string name, string group ) : this ( name )
        {
            this.m_ReadableGroupName = group;
        }

        #region IFieldSpecifier Members

        public Control CreateEditor ()
        {
            return new TextBox ();
        }

        public string GetValue ( object o )
        {
            // Returns the first non-null entry with this name and a non-empty value, so an empty
            // entry does not hide a later filled duplicate; otherwise the result is empty.
            Import.ICustomFields cfObject = o as Import.ICustomFields;
            if ( cfObject != null )
                foreach ( Import.ICustomField cf in cfObject.CustomFields )
                    if ( cf != null && cf.Name == m_Name && !string.IsNullOrEmpty ( cf.Value ) )
                        return cf.Value;
            return string.Empty;
        }

        public void SetValue ( object o, string txt )
        {
            // Objects that are not ICustomFields are left unchanged. Trimmed text goes into the
            // first non-null entry with this name, or into a newly added CustomField when no entry
            // matches.
            Import.ICustomFields cfObject = o as Import.ICustomFields;
            if ( cfObject != null )
            {
                if ( cfObject.CustomFields.Count > 0 )
                    foreach ( Import.ICustomField cf in cfObject.CustomFields )
                        if ( cf != null && cf.Name == m_Name )
                        {
                            cf.Value = txt.Trim ();
                            return;
                        }
                cfObject.CustomFields.Add ( new Import.CustomField ( this.m_Name, txt.Trim () ) );
            }
        }
        #endregion
    }
}
