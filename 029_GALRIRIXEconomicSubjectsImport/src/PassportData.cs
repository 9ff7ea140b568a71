/*
 * Four cell parsers that each write one passport field of a natural person: number, series, issue
 * date and issuing authority. Each skips empty text and reaches the passport through
 * IAdditionalDataNaturalPerson. If the item does not implement that interface, the as-cast yields
 * null and the assignment throws NullReferenceException.
 */
using System;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class PassportNumberFormat : ICellParser
    {
        #region ICellParser
        public string Name
        {
            get { return "№ паспорта"; }
            set { }
        }
        public string Type
        {
            get
            {
                return OutType.NaturalPerson;
            }
        }
        public char Id
        {
            get { return 'q'; }
        }
        public void ParseToItem(string txt, IEconomicItem em)
        {
            // Text is stored as given, with no trimming or format check, so whitespace-only text
            // is still written.
            if (txt != "")
                (em as IAdditionalDataNaturalPerson).Passport.Number = txt;
        }
        #endregion
        /// <summary>
        /// Shared instance registered in Predefined under Id 'q' in the passport group.
        /// </summary>
        public static PassportNumberFormat Instance = new PassportNumberFormat();
    }

    public class PassportSeriaFormat : ICellParser
    {
        #region ICellParser
        public string Name
        {
            get { return "Серия паспорта"; }
            set { }
        }
        public string Type
        {
            get
            {
                return OutType.NaturalPerson;
            }
        }
        public char Id
        {
            get { return 'w'; }
        }
        public void ParseToItem(string txt, IEconomicItem em)
        {
            // Stored verbatim, following the same empty-text rule as the number.
            if (txt != "")
                (em as IAdditionalDataNaturalPerson).Passport.Series = txt;
        }
        #endregion
        public static PassportSeriaFormat Instance = new PassportSeriaFormat();
    }

    public class PassportDateOutFormat : ICellParser
    {
        #region ICellParser
        public string Name
        {
            get { return "Дата выдачи паспорта"; }
            set { }
        }
        public string Type
        {
            get
            {
                return OutType.NaturalPerson;
            }
        }
        public char Id
        {
            get { return 'y'; }
        }
        public void ParseToItem(string txt, IEconomicItem em)
        {
            // DateTime.TryParse uses the current culture, so the day and month order follow it.
            // Unparseable text leaves the previous issue date unchanged instead of failing the
            // row.
            DateTime result;
            if (txt != "")
                if (DateTime.TryParse(txt, out result))
                    (em as IAdditionalDataNaturalPerson).Passport.DateOfIssuance = result;
        }
        #endregion
        public static PassportDateOutFormat Instance = new PassportDateOutFormat();
    }

    public class PassportWhoIssuedFormat : ICellParser
    {
        #region ICellParser
        public string Name
        {
            get { return "Кем выдан паспорт"; }
            set { }
        }
        public string Type
        {
            get
            {
                return OutType.NaturalPerson;
            }
        }
        public char Id
        {
            get { return 'u'; }
        }
        public void ParseToItem(string txt, IEconomicItem em)
        {
            // Stored verbatim. PassportFullParser can also write this field from a combined cell;
            // whichever parser runs later overwrites it.
            if (txt != "")
                (em as IAdditionalDataNaturalPerson).Passport.WhoIssued = txt;
        }
        #endregion
        public static PassportWhoIssuedFormat Instance = new PassportWhoIssuedFormat();
    }
}
