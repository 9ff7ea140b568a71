/*
 * Holds a person's contact identifier, surname, first name, middle name and INN as plain mutable
 * properties; each getter and setter only passes its backing field through, with no validation.
 * The backing fields are hidden from debugger variable windows, so each value shows once, through
 * its property.
 */
using System;
using System.Diagnostics;
using System.Reflection.Emit;

namespace Addresses
{
    class Person
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Guid contactId;
        /// <summary>
        /// A non-nullable Guid, so an instance never given a value reads as Guid.Empty.
        /// </summary>
        public Guid ContactId
        {
            get { return contactId; }
            set { contactId = value; }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string lastname;
        public string Lastname
        {
            get { return lastname; }
            set { lastname = value; }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string firstname;
        public string Firstname
        {
            get { return firstname; }
            set { firstname = value; }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string middlename;
        public string Middlename
        {
            get { return middlename; }
            set { middlename = value; }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string inn;
        public string INN
        {
            get { return inn; }
            set { inn = value; }
        }
    }
}
