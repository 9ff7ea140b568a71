/*
 * Provides four small immutable generic records holding two, four, three or one value, all
 * compared by value. Each record sets its readonly fields once in the constructor and exposes them
 * through get-only properties named like the parameters. ToString, Equals and GetHashCode are
 * built from those same fields in declaration order, so instances with equal fields are equal and
 * hash alike. Debugger attributes keep the raw fields out of watch windows and make the debugger
 * step over the constructor and overrides. Instances share no state, and no call order is
 * required.
 */
namespace GALRIRIX.GARTARO.WebForms.Utils
{
    // Tuple
    internal sealed class StatusTextRecord<T0, T1>
    {
        /// <summary>
        /// Hidden in the debugger so watch windows show the status property alone, not both it and
        /// this backing field. Being readonly, the value is fixed once by the constructor.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private readonly T0 _status;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private readonly T1 _text;

        /// <summary>
        /// Stores the arguments as given, with no null or range checks, so a record may hold a null
        /// status or text. DebuggerHidden makes the debugger step over this body.
        /// </summary>
        [System.Diagnostics.DebuggerHidden]
        public StatusTextRecord(T0 status, T1 text) { this._status = status; this._text = text; }
        /// <summary>
        /// Lower-case property names match the constructor parameters and appear verbatim in
        /// ToString's output.
        /// </summary>
        public T0 status { get => this._status; }
        public T1 text { get => this._text; }

        [System.Diagnostics.DebuggerHidden]
        public override string ToString()
        {
            // Builds the text field by field. For example, new StatusTextRecord<int, string>(1,
            // "ok") prints { status = 1, text = ok }. A null text prints { status = 1, text =  },
            // because appending a null object adds nothing.
            System.Text.StringBuilder builder = new System.Text.StringBuilder();
            builder.Append("{ status = ");
            // The cast selects the Append(object) overload, which calls ToString on the value, so
            // any T0 works without a type-specific overload.
            builder.Append((object)this._status);
            builder.Append(", text = ");
            builder.Append((object)this._text);
            builder.Append(" }");
            return builder.ToString();
        }

        [System.Diagnostics.DebuggerHidden]
        public override bool Equals(object value)
        {
            // The type test fails for null and for any other type, including a StatusTextRecord
            // with different type arguments. So a <int, string> record holding 1 and "a" never
            // equals a <long, string> record holding the same values. The default comparers treat
            // two null fields as equal, and sealing the class keeps the test symmetric.
            return value is StatusTextRecord<T0, T1> that
                && System.Collections.Generic.EqualityComparer<T0>.Default.Equals(this._status, that._status)
                && System.Collections.Generic.EqualityComparer<T1>.Default.Equals(this._text, that._text);
        }

        [System.Diagnostics.DebuggerHidden]
        public override int GetHashCode()
        {
            // Starts from a fixed seed. For each field in order, it multiplies by a fixed factor
            // and adds that field's hash, and the default comparer gives 0 for a null field. In
            // the default unchecked context, the multiplication wraps on overflow instead of
            // throwing. Equals uses the same fields and comparers, so equal records hash alike,
            // while swapping the two fields' values usually changes the hash.
            int hash = 1571301191;
            hash = -1521134295 * hash + System.Collections.Generic.EqualityComparer<T0>.Default.GetHashCode(this._status);
            hash = -1521134295 * hash + System.Collections.Generic.EqualityComparer<T1>.Default.GetHashCode(this._text);
            return hash;
        }
    }

    // Tuple
    internal sealed class OrganizationRecord<T0, T1, T2, T3>
    {
        /// <summary>
        /// OrganizationRecord follows the same pattern with four fields: name, inn, ogrn and
        /// address. Each is hidden from the debugger and exposed by a same-named property.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private readonly T0 _name;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private readonly T1 _inn;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private readonly T2 _ogrn;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private readonly T3 _address;

        /// <summary>
        /// All four values are stored unchecked, so any of them may be null or empty and still form
        /// a record.
        /// </summary>
        [System.Diagnostics.DebuggerHidden]
        public OrganizationRecord(T0 name, T1 inn, T2 ogrn, T3 address) { this._name = name; this._inn = inn; this._ogrn = ogrn; this._address = address; }
        public T0 name { get => this._name; }
        public T1 inn { get => this._inn; }
        public T2 ogrn { get => this._ogrn; }
        public T3 address { get => this._address; }

        [System.Diagnostics.DebuggerHidden]
        public override string ToString()
        {
            // Example: the arguments ("A", 1, 2, "B") print as { name = A, inn = 1, ogrn = 2,
            // address = B }.
            System.Text.StringBuilder builder = new System.Text.StringBuilder();
            builder.Append("{ name = ");
            builder.Append((object)this._name);
            builder.Append(", inn = ");
            builder.Append((object)this._inn);
            builder.Append(", ogrn = ");
            builder.Append((object)this._ogrn);
            builder.Append(", address = ");
            builder.Append((object)this._address);
            builder.Append(" }");
            return builder.ToString();
        }

        [System.Diagnostics.DebuggerHidden]
        public override bool Equals(object value)
        {
            // Fields are compared in declaration order and the && chain stops at the first
            // mismatch. So two records that differ only in address still compare all three earlier
            // fields first.
            return value is OrganizationRecord<T0, T1, T2, T3> that
                && System.Collections.Generic.EqualityComparer<T0>.Default.Equals(this._name, that._name)
                && System.Collections.Generic.EqualityComparer<T1>.Default.Equals(this._inn, that._inn)
                && System.Collections.Generic.EqualityComparer<T2>.Default.Equals(this._ogrn, that._ogrn)
                && System.Collections.Generic.EqualityComparer<T3>.Default.Equals(this._address, that._address);
        }

        [System.Diagnostics.DebuggerHidden]
        public override int GetHashCode()
        {
            // Uses the same fold as StatusTextRecord with its own seed, applied to name, inn,
            // ogrn, then address.
            int hash = -1436357258;
            hash = -1521134295 * hash + System.Collections.Generic.EqualityComparer<T0>.Default.GetHashCode(this._name);
            hash = -1521134295 * hash + System.Collections.Generic.EqualityComparer<T1>.Default.GetHashCode(this._inn);
            hash = -1521134295 * hash + System.Collections.Generic.EqualityComparer<T2>.Default.GetHashCode(this._ogrn);
            hash = -1521134295 * hash + System.Collections.Generic.EqualityComparer<T3>.Default.GetHashCode(this._address);
            return hash;
        }
    }

    // Tuple
    internal sealed class ContactRecord<T0, T1, T2>
    {
        /// <summary>
        /// ContactRecord holds email, fax and phone in that order, and the same order drives
        /// ToString, Equals and the hash.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private readonly T0 _email;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private readonly T1 _fax;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private readonly T2 _phone;

        [System.Diagnostics.DebuggerHidden]
        public ContactRecord(T0 email, T1 fax, T2 phone) { this._email = email; this._fax = fax; this._phone = phone; }
        public T0 email { get => this._email; }
        public T1 fax { get => this._fax; }
        public T2 phone { get => this._phone; }

        [System.Diagnostics.DebuggerHidden]
        public override string ToString()
        {
            System.Text.StringBuilder builder = new System.Text.StringBuilder();
            builder.Append("{ email = ");
            builder.Append((object)this._email);
            builder.Append(", fax = ");
            builder.Append((object)this._fax);
            builder.Append(", phone = ");
            builder.Append((object)this._phone);
            builder.Append(" }");
            return builder.ToString();
        }

        [System.Diagnostics.DebuggerHidden]
        public override bool Equals(object value)
        {
            // Two contacts are equal only when all three fields match under their default
            // comparers. So when T1 is string, a null fax differs from an empty fax.
            return value is ContactRecord<T0, T1, T2> that
                && System.Collections.Generic.EqualityComparer<T0>.Default.Equals(this._email, that._email)
                && System.Collections.Generic.EqualityComparer<T1>.Default.Equals(this._fax, that._fax)
                && System.Collections.Generic.EqualityComparer<T2>.Default.Equals(this._phone, that._phone);
        }

        [System.Diagnostics.DebuggerHidden]
        public override int GetHashCode()
        {
            int hash = -413181266;
            hash = -1521134295 * hash + System.Collections.Generic.EqualityComparer<T0>.Default.GetHashCode(this._email);
            hash = -1521134295 * hash + System.Collections.Generic.EqualityComparer<T1>.Default.GetHashCode(this._fax);
            hash = -1521134295 * hash + System.Collections.Generic.EqualityComparer<T2>.Default.GetHashCode(this._phone);
            return hash;
        }
    }

    // Tuple
    internal sealed class NameRecord<T0>
    {
        /// <summary>
        /// NameRecord wraps a single value but keeps the same value-based Equals, GetHashCode and
        /// ToString as the larger records.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private readonly T0 _name;

        [System.Diagnostics.DebuggerHidden]
        public NameRecord(T0 name) { this._name = name; }
        public T0 name { get => this._name; }

        [System.Diagnostics.DebuggerHidden]
        public override string ToString()
        {
            System.Text.StringBuilder builder = new System.Text.StringBuilder();
            builder.Append("{ name = ");
            builder.Append((object)this._name);
            builder.Append(" }");
            return builder.ToString();
        }

        [System.Diagnostics.DebuggerHidden]
        public override bool Equals(object value)
        {
            // With one field, equality reduces to the exact-type test plus the default comparer on
            // name.
            return value is NameRecord<T0> that
                && System.Collections.Generic.EqualityComparer<T0>.Default.Equals(this._name, that._name);
        }

        [System.Diagnostics.DebuggerHidden]
        public override int GetHashCode()
        {
            // A null name contributes 0, so its hash is just the seed times the multiplier,
            // wrapped to 32 bits.
            int hash = 1658897841;
            hash = -1521134295 * hash + System.Collections.Generic.EqualityComparer<T0>.Default.GetHashCode(this._name);
            return hash;
        }
    }

}
