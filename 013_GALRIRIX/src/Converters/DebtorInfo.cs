/*
 * Plain holder of a debtor's identifier, JSON text, sex flag and name.
 */
using System;

namespace Converters
{
    class DebtorInfo
    {
        public Guid DebtorId { get; set; }

        public string Json { get; set; }

        public bool Sex { get; set; }

        public string Name { get; set; }
    }
}
