/*
 * Copies a cell's text into the last name of items that have name parts; the reported category
 * depends on the shared ParsersForColumnForm.IsNaturalPerson flag.
 */
using System;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class LastNameFormat : ICellParser 
    {
        public static ICellParser Instance = new LastNameFormat();

        public const string _name = "Фамилия";

        public char Id
        {
            get { return 'l'; }
        }

        public string Name
        {
            get
            {
                return _name;
            }
            set
            {;}
        }

        public string Type
        {
            get
            {
                // Read on each call, so the same instance reports "NaturalPerson" or "LegalPerson"
                // as that static flag changes.
                if (ParsersForColumnForm.IsNaturalPerson) return "NaturalPerson";
                return "LegalPerson";
            }
        }

        /// <summary>
        /// Only a natural person has name parts; other items are skipped.
        /// </summary>
        public void ParseToItem(string txt, IEconomicItem em)
        {
            INaturalPersonName person = em as INaturalPersonName;
            // Empty text is not filtered out, so an empty cell clears the last name of a natural
            // person.
            if (person != null) person.LastName = txt;
        }
    }
}
