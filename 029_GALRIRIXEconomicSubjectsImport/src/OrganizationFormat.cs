/*
 * Stores a cell's text as the Organization of an IEmployee item, with the category reported as
 * "NaturalPerson"; empty cells change nothing.
 */
using System;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class OrganizationFormat : ICellParser
    {
        public static OrganizationFormat Instance = new OrganizationFormat();

        public string Name
        {
            get
            {
                return "Организация";
            }
            set
            {;}
        }

        public string Type
        {
            get
            {
                return "NaturalPerson";
            }
        }

        public char Id
        {
            get
            {
                return ',';
            }
        }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            // A non-empty cell replaces any existing Organization value.
            if (txt != "")
            {
                ((IEmployee)em).Organization = txt;
            }
        }

    }
}
