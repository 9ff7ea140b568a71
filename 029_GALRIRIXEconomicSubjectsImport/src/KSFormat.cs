/*
 * Stores the KS value from a cell in the BankInfo of a legal person's first bank account. It
 * creates that account and its Bank when absent, and skips empty cells and natural persons.
 */
using System;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class KSFormat : ICellParser
    {
        public static KSFormat Instance = new KSFormat();       

        public string Name
        {
            get
            {
                return "К/C";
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
                return 'E';
            }
        }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            if (txt != "")
            {
                // This compares the item's Type exactly with NaturalPerson; any other type goes on
                // to the LegalPerson cast.
                if (em.Type == typeof(NaturalPerson)) return;
            
                LegalPerson lp = (LegalPerson)em;
                // A fresh account is completed before it is added to BankAccounts, so the list
                // never holds an account without a Bank from this path.
                if (lp.BankAccounts.Count == 0)
                {
                    BankAccount ba = new BankAccount(lp);
                    if (ba.Bank == null)
                    {
                        ba.Bank = new Bank();
                    }
                    ba.Bank.BankInfo.KS = txt;
                    lp.BankAccounts.Add(ba);
                }
                else
                {
                    // Existing account at index 0 may lack a Bank, for example when it was created
                    // by the RS parser, which sets no Bank, so one is made before KS is written.
                    if (((IBankAccount)lp.BankAccounts[0]).Bank == null)
                    {
                        ((IBankAccount)lp.BankAccounts[0]).Bank = new Bank();
                    }
                    ((IBankAccount)lp.BankAccounts[0]).Bank.BankInfo.KS = txt;
                }
            }
        }

    }
}
