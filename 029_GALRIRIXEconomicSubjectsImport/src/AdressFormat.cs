/*
 * Column parsers that copy one imported text cell onto a subject item. The address parsers cast
 * the item to IFullAddressed and get its address list from ParsersForColumnForm.GetAddress. They
 * then write the same text into every address in that list, so one cell fills all of an item's
 * addresses at once. The email and note parsers write onto the item as ISubject instead. Each
 * class has a shared Instance, a one-character Id, a fixed Name and the category "Subject". In
 * every class an exactly empty cell leaves the item unchanged.
 */
using System;
using System.Collections.Generic;
using GALRIRIX.Common.USettings;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class AddressLineFormat: ICellParser
    {
        /// <summary>
        /// One shared object is enough because the parser has no instance fields and keeps nothing
        /// between rows.
        /// </summary>
        public static AddressLineFormat Instance = new AddressLineFormat();

        public const string _name = "Адрес в населённом пункте";

        /// <summary>
        /// One-character code for this column kind; each parser class in this namespace returns a
        /// different character.
        /// </summary>
        public char Id
        {
            get { return 'a'; }
        }

        public string Name
        {
            get
            {
                return _name;
            }
            // The setter body is empty, so assigning Name has no effect and the label stays fixed.
            set
            {;}
        }

        /// <summary>
        /// Parsers in this file report "Subject", while the bank and name parsers report
        /// "LegalPerson" or "NaturalPerson".
        /// </summary>
        public string Type
        {
            get
            {
                return "Subject";
            }
        }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            // The cast runs before the empty check, so an item without IFullAddressed throws
            // InvalidCastException even for an empty cell.
            IFullAddressed addressed = (IFullAddressed)em;
            // Only the exact empty string is skipped; a cell holding spaces is written as is.
            if (txt != "")
            {
                System.Collections.IList all = ParsersForColumnForm.GetAddress(addressed);
                // Every address in the list gets the text, and an empty list means nothing is
                // written.
                foreach (IAddress ad in all)
                {
                    ad.AddressLine = txt;
                }
            }
        }
    }

    public class ProvinceFormat : ICellParser
    {
        public static ProvinceFormat Instance = new ProvinceFormat();

        public const string _name = "Регион";

        public char Id
        {
            get { return 'p'; }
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
                return "Subject";
            }
        }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            IFullAddressed addressed = (IFullAddressed)em;
            if (txt != "")
            {
                // Same fan-out as the address line parser: every address of the item gets this
                // province.
                System.Collections.IList all = ParsersForColumnForm.GetAddress(addressed);
                foreach (IAddress ad in all)
                {
                    ad.Province = txt;
                }
            }
        }
    }

    public class CityFormat : ICellParser
    {
        public static ICellParser Instance = new CityFormat();

        public const string _name = "Населенный пункт";

        public char Id
        {
            get { return 'c'; }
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
                return "Subject";
            }
        }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            IFullAddressed addressed = (IFullAddressed)em;
            if (txt != "")
            {
                // Each address receives the same city value and overwrites whatever it held.
                System.Collections.IList all = ParsersForColumnForm.GetAddress(addressed);
                foreach (IAddress ad in all)
                {
                    ad.City = txt;
                }
            }
        }
    }

    public class ZipCodeFormat : ICellParser
    {
        public static ICellParser Instance = new ZipCodeFormat();

        public const string _name = "Индекс";

        public char Id
        {
            get { return 'z'; }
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
                return "Subject";
            }
        }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            IFullAddressed addressed = (IFullAddressed)em;
            if (txt != "")
            {
                // The zip text is stored verbatim, with no trimming or format check.
                System.Collections.IList all = ParsersForColumnForm.GetAddress(addressed);
                foreach (IAddress ad in all)
                {
                    ad.ZipCode = txt;
                }
            }
        }
    }

    public class EmailFormat: ICellParser
    {
        public static ICellParser Instance = new EmailFormat();

        public char Id
        {
            get { return 'e'; }
        }

        public string Name
        {
            get
            {
                return "Электронный адрес";
            }
            set
            {;}
        }

        public string Type
        {
            get
            {
                return "Subject";
            }
        }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            // Overwrites any existing Email; an empty cell keeps the old value.
            if (txt != "")
            {
                (em as ISubject).Email = txt;
            }
        }
    }

    public class NoteFormat : ICellParser
    {
        public static ICellParser Instance = new NoteFormat();

        public char Id
        {
            get { return 'n'; }
        }

        public string Name
        {
            get
            {
                return "Примечания";
            }
            set
            {;}
        }

        public string Type
        {
            get
            {
                return "Subject";
            }
        }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            // Appends rather than overwrites: an empty Note takes the text directly; otherwise the
            // old note is trimmed and joined by a line holding a single dash. For example, Note
            // "old " and cell "new" give "old\r\n-\r\nnew", so parsing several cells into one item
            // stacks the entries.
            if (txt != "")
            {
                ((ISubject)em).Note = ((ISubject)em).Note == "" ? txt : string.Format("{0}\r\n-\r\n{1}", ((ISubject)em).Note.Trim(), txt);
            }
        }
    }

}
