/*
 * Writes the RKC value from a cell into the BankInfo of a legal person's first bank account. It
 * creates that account and its Bank on demand, and skips empty cells and natural persons.
 */
using System;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class RKCFormat : ICellParser
    {
        public static RKCFormat Instance = new RKCFormat();

        public string Name
        {
            get
            {
                return "Название РКЦ";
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
                return 'W';
            }
        }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            if (txt != "")
            {
                // The check compares Type exactly with NaturalPerson; all other items continue to
                // the LegalPerson cast.
                if (em.Type == typeof(NaturalPerson)) return;

                LegalPerson lp = (LegalPerson)em;
                // A new account is fully prepared, with a Bank and the RKC set, before it is
                // added, so other bank columns find it at index 0.
                if (lp.BankAccounts.Count == 0)
                {
                    BankAccount ba = new BankAccount(lp);
                    if (ba.Bank == null)
                    {
                        ba.Bank = new Bank();
                    }
                    ba.Bank.BankInfo.RKC = txt;
                    lp.BankAccounts.Add(ba);
                }
                else
                {
                    // Every bank parser writes into this same first account, so the RKC lands
                    // beside the BIK, KS and bank name.
                    if (((IBankAccount)lp.BankAccounts[0]).Bank == null)
                    {
                        ((IBankAccount)lp.BankAccounts[0]).Bank = new Bank();
                    }
                    ((IBankAccount)lp.BankAccounts[0]).Bank.BankInfo.RKC = txt;
                }
            }
        }
    }
}
