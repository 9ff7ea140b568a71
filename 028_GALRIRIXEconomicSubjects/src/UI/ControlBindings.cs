/*
 * Binds the public TextBox and ComboBox fields of a tool object to same-named public fields of a
 * control by reflection, then checks, hooks events and switches read-only over the same set of
 * fields. BindControlsByNamesAndCheck runs the steps in the order they need: bind this tool and
 * each nested ControlBindings field, verify that no text box or combo box field is still null,
 * then subscribe to change events. Nested tools are handled recursively in each step, and a change
 * at any level is re-raised through the Changed event of the top tool. Only public fields are
 * seen, because GetFields is called without binding flags.
 */
using System;
using System.Windows.Forms;
using System.Reflection;

namespace GALRIRIX.Economic.Subjects.UI
{
    /// <summary>
    /// This class binds the public TextBox and ComboBox fields of derived
    /// tool classes to the same-named public fields of a control
    /// (a "txt" or "cb" prefix of the control's field is ignored),
    /// checks that all of them were bound, binds nested tools recursively,
    /// switches the bound controls to read-only and reports their changes.
    /// </summary>
    public class ControlBindings
    {
        /// <summary>
        /// Prefixes stripped from a control field name when no tool field has the full name:
        /// "txtRS" binds to a tool field "RS", and "cbX" to "X".
        /// </summary>
        const string txt = "txt";
        const string cb = "cb";

        /// <summary>
        /// Search all Control fields (from first argument: Control)  
        /// which name are linked with MinName and bind them,
        /// </summary>
        public static void BindControlsByNames(object tools, Control ctrl, FieldInfo[] fields)
        {
            // The type test is exact, so a control field declared as a subclass of TextBox or
            // ComboBox is skipped, and fields of other types are ignored.
            foreach (FieldInfo fi in fields)
            {
                if (typeof(TextBox) == fi.FieldType)
                {
                    setSpecific(tools, ctrl, fi);
                }
                else if (typeof(ComboBox) == fi.FieldType)
                {
                    setSpecificComboBox(tools, ctrl, fi);
                }
            }
        }

        /// <summary>
        /// Copies the control's field value, the child control instance, into the tool's field; a
        /// null value is copied as null.
        /// </summary>
        private static void setByName(object tools, Control ctrl, FieldInfo fi, FieldInfo tfi )
        {
            object val = fi.GetValue(ctrl);
            tfi.SetValue(tools, val);
        }

        private static FieldInfo getTextFieldInfo(object tools, string name )
        {
            return getFieldInfo(tools, typeof(TextBox), name );
        }
        private static FieldInfo getComboBoxFieldInfo(object tools, string name)
        {
            return getFieldInfo(tools, typeof(ComboBox), name);
        }

        /// <summary>
        /// Linear search over public fields for one of exactly this type and this case-sensitive
        /// name; returns null when none matches.
        /// </summary>
        private static FieldInfo getFieldInfo(object tools, Type type, string name )
        {
            FieldInfo[] FA = tools.GetType().GetFields();

            foreach (FieldInfo fi in FA)
                if (type == fi.FieldType)
                {
                    if (name == fi.Name)
                    {
                        return fi;
                    }
                }
            return null;
        }

        /// <summary>
        /// Tries the full name first: a control field "RS" binds to "RS" directly, while "txtRS"
        /// misses and is retried as "RS". A field that matches neither way is left unbound without
        /// notice; BindingIsValid reports it later.
        /// </summary>
        private static void setSpecific(object tools, Control ctrl, FieldInfo fi)
        {
            string fiName = fi.Name;
            FieldInfo tfi = getTextFieldInfo(tools, fiName);

            if (null != tfi)
            {
                setByName(tools, ctrl, fi, tfi);
                return;
            }
            else if (fiName.StartsWith(ControlBindings.txt))
            {
                tfi = getTextFieldInfo(tools, fiName.Substring(txt.Length));
                if (null != tfi)
                {
                    setByName(tools, ctrl, fi, tfi);
                    return;
                }
            }
        }
        private static void setSpecificComboBox(object tools, Control ctrl, FieldInfo fi)
        {
            string fiName = fi.Name;
            FieldInfo tfi = getComboBoxFieldInfo(tools, fiName);

            if (null != tfi)
            {
                setByName(tools, ctrl, fi, tfi);
                return;
            }
            else if (fiName.StartsWith(ControlBindings.cb))
            {
                tfi = getComboBoxFieldInfo(tools, fiName.Substring(cb.Length));
                if (null != tfi)
                {
                    setByName(tools, ctrl, fi, tfi);
                    return;
                }
            }
        }
        /// <summary>
        /// Search all Control fields (from first argument: Control)  
        /// which name are linked with MinName and bind them,
        /// use self.fields via reflection
        /// </summary>
        public static void BindControlsByNames(object tools, Control ctrl)
        {
            // Uses the control's public fields, so private designer fields such as labels take no
            // part.
            BindControlsByNames(tools, ctrl, ctrl.GetType().GetFields());
        }
        /// <summary>
        /// Search all Control fields (from first argument: Control)  
        /// which name are linked with MinName and bind them,
        /// use self.fields via reflection and set bindings for all linked nested 
        /// ControlBindings kind members
        /// </summary>
        public virtual void BindControlsByNames( Control ctrl )
        {
            // Each nested tool reads the same control, so a bank account tool binds its own RS
            // field while its nested bank-info tool binds BIK, KS and RKC from txtBIK, txtKS and
            // txtRKC. Nested tool fields that are null are skipped here and caught by
            // BindingIsValid.
            BindControlsByNames( this, ctrl );
            
            Type type = this.GetType();
            FieldInfo[] FA = type.GetFields();

            foreach( FieldInfo fi in FA )
            {
                if( typeof( ControlBindings ).IsAssignableFrom( fi.FieldType) )
                {
                    ControlBindings controlBindings = fi.GetValue( this ) as ControlBindings;
                    if( controlBindings != null )
                    {
                        controlBindings.BindControlsByNames( ctrl );
                    }
                }
            }
        }
        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(ControlBindings));
        /// <summary>
        /// Logs the field name and returns false so the caller can return the result directly.
        /// </summary>
        private bool reportUnbinded(FieldInfo fi)
        {
            log.ErrorFormat("Field \"{0}\" was not bind!", fi.Name );
            return false;
        }
        /// <summary>
        /// report unbound variables and return unbound state;
        /// recursive implementation;
        /// can check only TextBox & ComboBox
        /// </summary>
        public virtual bool BindingIsValid
        {
            // Stops at the first failure. A null nested tool fails without logging at this level,
            // and an invalid one has already logged its own field. A null TextBox or ComboBox
            // field is logged and fails. Unlike binding, these checks accept subclasses of TextBox
            // and ComboBox.
            get
            {
                Type type = this.GetType();
                FieldInfo[] FA = type.GetFields();

                foreach (FieldInfo fi in FA)
                {
                    if (typeof(ControlBindings).IsAssignableFrom(fi.FieldType))
                    {
                        ControlBindings controlBindings = fi.GetValue(this) as ControlBindings;
                        if (controlBindings != null && controlBindings.BindingIsValid)
                        {
                            continue;
                        }
                        else
                            return false;
                    }
                    
                    if (typeof(TextBox).IsAssignableFrom(fi.FieldType))
                    {
                        object value = fi.GetValue(this);
                        if (null != value)
                            continue;
                        return reportUnbinded(fi);
                    }

                    if (typeof(ComboBox).IsAssignableFrom(fi.FieldType))
                    {
                        object value = fi.GetValue(this);
                        if (null == value)
                            return reportUnbinded(fi);
                    }
                }
                return true;
            }
        }
        /// <summary>
        /// Expects every nested tool, text box and combo box field to be non-null, or a
        /// NullReferenceException follows; BindControlsByNamesAndCheck runs check first, so such
        /// nulls surface as its exception instead. Each call adds another subscription, so calling
        /// it twice makes Changed fire twice per edit.
        /// </summary>
        public virtual void InitHandlers()
        {
            Type type = this.GetType();
            FieldInfo[] FA = type.GetFields();

            foreach (FieldInfo fi in FA)
            {
                if (typeof(ControlBindings).IsAssignableFrom(fi.FieldType))
                {
                    ControlBindings controlBindings = fi.GetValue(this) as ControlBindings;
                    controlBindings.InitHandlers();
                    // Forwarding the nested Changed into fieldChanged lets one subscription at the
                    // top see edits at any depth.
                    controlBindings.Changed += new EventHandler( fieldChanged );
                }
                else if (typeof(TextBox).IsAssignableFrom(fi.FieldType))
                {
                    TextBox tb = (TextBox)fi.GetValue(this);
                    tb.TextChanged += new EventHandler( fieldChanged );
                }
                else if (typeof(ComboBox).IsAssignableFrom(fi.FieldType))
                {
                    ComboBox cb = (ComboBox)fi.GetValue(this);
                    cb.SelectedIndexChanged += new EventHandler( fieldChanged );
                }
            }

        }
        /// <summary>
        /// combined ctor modification of all three dunction in sequence
        /// </summary>
        public void BindControlsByNamesAndCheck( Control ctrl)
        {
            // Binding must fill the fields before check reads them, and check must pass before
            // InitHandlers dereferences them.
            this.BindControlsByNames(ctrl);
            this.check();
            this.InitHandlers();
        }

        private void check()
        {
            if (!this.BindingIsValid)
            {
                // A plain Exception; the names of the unbound fields are in the log written by
                // reportUnbinded.
                throw new Exception("Неполная привязка полей!");
            }
        }

        /// <summary>
        /// Switch off writing onInput
        /// </summary>
        public bool ReadOnly
        {
            // Text boxes get ReadOnly, while combo boxes are disabled instead because ComboBox has
            // no ReadOnly property; nested tools receive the same value recursively and must not
            // be null.
            set
            {
                Type type = this.GetType();
                FieldInfo[] FA = type.GetFields();
                foreach (FieldInfo fi in FA)
                {
                    if (typeof(ControlBindings).IsAssignableFrom(fi.FieldType))
                    {
                        ControlBindings controlBindings = (ControlBindings)fi.GetValue(this);
                        controlBindings.ReadOnly = value;
                    }
                    else if (typeof(TextBox).IsAssignableFrom(fi.FieldType))
                    {
                        TextBox tb = (TextBox)fi.GetValue(this);
                        tb.ReadOnly = value;
                    }
                    else if (typeof(ComboBox).IsAssignableFrom(fi.FieldType))
                    {
                        ComboBox cb = (ComboBox)fi.GetValue(this);
                        cb.Enabled = ! value;
                    }
                }
            }
        
        }

        /// <summary>
        /// Raised with the original sender, the text box or combo box that changed, even when the
        /// change came from a nested tool.
        /// </summary>
        public event EventHandler Changed;
        private void fieldChanged(object sender, EventArgs e)
        {
            if (Changed != null)
                Changed(sender, e);
        }
    }
}
