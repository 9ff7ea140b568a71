/*
 * Holds a debtor's Guid, name, a boolean sex flag and a raw JSON string.
 */
namespace Debtor
{
    using System;

    internal class DebtorProfile
    {
        public Guid DebtorId { get; set; }

        public string Json { get; set; }

        public bool Sex { get; set; }

        public string Name { get; set; }
    }
}
