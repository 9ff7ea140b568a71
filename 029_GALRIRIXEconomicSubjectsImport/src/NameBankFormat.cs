/*
 * Writes a bank name from a cell onto the Bank of a legal person's first bank account. It creates
 * the account and the Bank when they are missing, and leaves natural persons and empty cells
 * alone.
 */
using System;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class NameBankFormat : ICellParser
    {
        public static NameBankFormat Instance = new NameBankFormat();

        public string Name
        {
            get
            {
                return "Название банка";
            }
            set
            {;}
        }

        public string Type
        {
            get
            {
                return "LegalPerson";
            }
        }

        public char Id
        {
            get
            {
                return '/';
            }
        }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            if (txt != "")
            {
                // Only an exact NaturalPerson Type is skipped; every other item is treated as a
                // LegalPerson.
                if (em.Type == typeof(NaturalPerson)) return;

                LegalPerson lp = (LegalPerson)em;
                // Whichever bank column is parsed first creates the account; later bank columns
                // reuse it at index 0.
                if (lp.BankAccounts.Count == 0)
                {
                    BankAccount ba = new BankAccount(lp);
                    if (ba.Bank == null)
                    {
                        ba.Bank = new Bank();
                    }
                    ba.Bank.Name = txt;
                    lp.BankAccounts.Add(ba);
                }
                else
                {
                    // An account may exist without a Bank, for example one created by the RS
                    // parser, so a Bank is supplied before its Name is set.
                    if (((IBankAccount)lp.BankAccounts[0]).Bank == null)
                    {
                        ((IBankAccount)lp.BankAccounts[0]).Bank = new Bank();
                    }
                    ((IBankAccount)lp.BankAccounts[0]).Bank.Name = txt;
                }
            }
        }
    }
}
