/*
 * Holds a contact's Guid identifier, last, first and middle names, and an INN string.
 */
namespace DebtorPassport
{
    using System;

    internal class ContactPerson
    {
        public Guid ContactId { get; set; }

        public string Lastname { get; set; }

        public string Firstname { get; set; }

        public string Middlename { get; set; }

        public string INN { get; set; }
    }
}
