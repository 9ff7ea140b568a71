/*
 * Marks an account transaction as outcome; importers and transactions test its Type override to
 * route it to AddOutcome.
 */
using System;
using GALRIRIX.Economic.Import;

// Транзакции

namespace GALRIRIX.Economic.Objects.AccountTransactions
{
    public class Outcome : AccountTransaction
    {
        public override Type Type
        {
            get { return typeof(Outcome); }
        }

        public Outcome()
        {
        }
    }
}
