/*
 * Field specifier that finds a member by Name, trying a public property first and then a public
 * field. It returns the member's value through ToString and writes text back by parsing it as a
 * DateTime.
 */
using System;
using System.Windows.Forms;
using System.Reflection;

using GALRIRIX.Merger;
using GALRIRIX.Common;

namespace GALRIRIX.Economic.Subjects.Merger
{
    public class SimpleDateTimeFieldSpecifier : IFieldSpecifier
    {
        public string ReadableGroupName { get; private set; }
        public string ReadableName { get; private set; }
        public string Name { get; private set; }
        public SimpleDateTimeFieldSpecifier ( string rgn, string rn, string n )
        {
            ReadableGroupName = rgn;
            ReadableName = rn;
            Name = n;
        }

        #region IFieldSpecifier Members

        public bool CanBeEditedInPlace
        {
            get { return true; }
        }

        public Control CreateEditor ()
        {
            return new TextBox ();
        }

        public string GetValue ( object o )
        {
            // Throws when the member holds null, because ToString is called on it; it also throws
            // when neither a property nor a field has the name, because GetField then returns
            // null.
            Type t = o.GetType ();
            PropertyInfo pi = t.GetProperty ( Name );
            if ( pi != null ) return pi.GetValue ( o, null ).ToString ();
            else
            {
                FieldInfo fi = t.GetField ( Name );
                return fi.GetValue ( o ).ToString ();
            }
        }

        public bool IsKeyField
        {
            get { return false; }
        }

        public void SetValue ( object o, string txt )
        {
            // DateTime.Parse follows the current culture and throws FormatException on bad text,
            // so the member must accept a DateTime, such as a DateTime or DateTime? property.
            Type t = o.GetType ();
            PropertyInfo pi = t.GetProperty ( Name );
            if ( pi != null ) pi.SetValue ( o, DateTime.Parse ( txt ), null );
            else
            {
                FieldInfo fi = t.GetField ( Name );
                fi.SetValue ( o, DateTime.Parse ( txt ) );
            }
        }

        #endregion

    }
}
