/*
 * Marks an account transaction as income; importers and transactions test its Type override to
 * route it to AddIncome.
 */
using System;
using GALRIRIX.Economic.Import;

// Транзакции

namespace GALRIRIX.Economic.Objects.AccountTransactions
{
    public class Income : AccountTransaction
    {
        public override Type Type
        {
            get { return typeof(Income); }
        }

        public Income()
        {
        }
    }
}
