/*
 * Stores the RS value from a cell on a legal person's first bank account, creating the account
 * when the list is empty. Natural persons and empty cells are skipped.
 */
using System;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class RSFormat : ICellParser
    {
        public static RSFormat Instance = new RSFormat();

        public string Name
        {
            get
            {
                return "Расчетный счет";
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
                return '.';
            }
        }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            if (txt != "")
            {
                // The NaturalPerson type is matched exactly, and any other item is cast to
                // LegalPerson.
                if (em.Type == typeof(NaturalPerson)) return;

                LegalPerson lp = (LegalPerson)em;
                if (lp.BankAccounts.Count == 0)
                {
                    // RS lives on the account itself, so this parser, unlike the other bank
                    // parsers, creates no Bank object.
                    BankAccount ba = new BankAccount(lp);
                    ((IBankAccount)ba).RS = txt;
                    // The account is added only after RS is set, and later bank columns reuse it
                    // as BankAccounts[0].
                    lp.BankAccounts.Add(ba);
                }
                else
                {
                    ((IBankAccount)lp.BankAccounts[0]).RS = txt;
                }
            }
        }
    }
}
