/*
 * Cell parsers for tax identifiers and a few personal fields. Each copies non-empty cell text into
 * one property of the item through an interface cast. The Type value groups them: INN targets any
 * subject, birth date and place a natural person, and KPP, OGRN and the classification codes a
 * legal person. None checks the format or length of the code.
 */
using System;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class INNFormat : ICellParser
    {
        #region ICellParser
        public string Name
        {
            get { return "ИНН"; }
            set { }
        }
        public string Type
        {
            get
            {
                return OutType.Subject;
            }
        }
        public char Id
        {
            get { return 'i'; }
        }
        /// <summary>
        /// An item not implementing IRussianTaxInfo makes the as-cast null, and the assignment
        /// throws NullReferenceException. The text is stored untrimmed.
        /// </summary>
        public void ParseToItem(string txt, IEconomicItem em)
        {
            if (txt != "")
                (em as IRussianTaxInfo).INN = txt;
        }
        #endregion
        /// <summary>
        /// Shared stateless instance registered in Predefined under Id 'i'.
        /// </summary>
        public static INNFormat Instance = new INNFormat();
    }

    public class BirthDateFormat : ICellParser
    {
        #region ICellParser
        public string Name
        {
            get { return "Дата рождения"; }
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
            get { return 'o'; }
        }
        /// <summary>
        /// TryParse follows the current culture. Text it cannot parse leaves BirthDate as it was
        /// instead of failing the row.
        /// </summary>
        public void ParseToItem(string txt, IEconomicItem em)
        {
            DateTime result;
            if (txt != "")
                if (DateTime.TryParse(txt, out result))
                    (em as IBorn).BirthDate = result;
        }
        #endregion
        public static BirthDateFormat Instance = new BirthDateFormat();
    }

    public class BirthPlaceFormat : ICellParser
    {
        #region ICellParser
        public string Name
        {
            get { return "Место рождения"; }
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
            get { return '['; }
        }
        /// <summary>
        /// Free text, stored as given whenever it is non-empty.
        /// </summary>
        public void ParseToItem(string txt, IEconomicItem em)
        {
            if (txt != "")
                (em as IBorn).BirthPlace = txt;
        }
        #endregion
        public static BirthPlaceFormat Instance = new BirthPlaceFormat();
    }

    public class KPPFormat : ICellParser
    {
        #region ICellParser
        public string Name
        {
            get { return "КПП"; }
            set { }
        }
        public string Type
        {
            get
            {
                return OutType.LegalPerson;
            }
        }
        public char Id
        {
            get { return ']'; }
        }
        /// <summary>
        /// Written through IRussianTaxInfoLegalPerson directly, so an item lacking that interface
        /// throws NullReferenceException here; OGRN below behaves the same way.
        /// </summary>
        public void ParseToItem(string txt, IEconomicItem em)
        {
            if (txt != "")
                (em as IRussianTaxInfoLegalPerson).KPP = txt;
        }
        #endregion
        public static KPPFormat Instance = new KPPFormat();
    }

    public class OGRNFormat : ICellParser
    {
        #region ICellParser
        public string Name
        {
            get { return "ОГРН"; }
            set { }
        }
        public string Type
        {
            get
            {
                return OutType.LegalPerson;
            }
        }
        public char Id
        {
            get { return 'd'; }
        }
        public void ParseToItem(string txt, IEconomicItem em)
        {
            if (txt != "")
                (em as IRussianTaxInfoLegalPerson).OGRN = txt;
        }
        #endregion
        public static OGRNFormat Instance = new OGRNFormat();
    }

    public class OKPOFormat : ICellParser
    {
        #region ICellParser
        public string Name
        {
            get { return "ОКПО"; }
            set { }
        }
        public string Type
        {
            get
            {
                return OutType.LegalPerson;
            }
        }
        public char Id
        {
            get { return 'g'; }
        }
        /// <summary>
        /// The double as-cast yields non-null only when the item implements both IRussianTaxInfo
        /// and IRussianTaxInfoLegalPerson. Otherwise the result is null and the assignment throws
        /// NullReferenceException.
        /// </summary>
        public void ParseToItem(string txt, IEconomicItem em)
        {
            if (txt != "")
                (em as IRussianTaxInfo as IRussianTaxInfoLegalPerson).OKPO = txt;
        }
        #endregion
        public static OKPOFormat Instance = new OKPOFormat();
    }

    public class OKVEDFormat : ICellParser
    {
        #region ICellParser
        public string Name
        {
            get { return "ОКВЭД"; }
            set { }
        }
        public string Type
        {
            get
            {
                return OutType.LegalPerson;
            }
        }
        public char Id
        {
            get { return 'j'; }
        }
        public void ParseToItem(string txt, IEconomicItem em)
        {
            // Same double cast and failure rule as OKPO.
            if (txt != "")
                (em as IRussianTaxInfo as IRussianTaxInfoLegalPerson).OKVED = txt;
        }
        #endregion
        public static OKVEDFormat Instance = new OKVEDFormat();
    }

    public class OKFSFormat : ICellParser
    {
        #region ICellParser
        public string Name
        {
            get { return "ОКФС"; }
            set { }
        }
        public string Type
        {
            get
            {
                return OutType.LegalPerson;
            }
        }
        public char Id
        {
            get { return ';'; }
        }
        public void ParseToItem(string txt, IEconomicItem em)
        {
            // Same double cast and failure rule as OKPO.
            if (txt != "")
                (em as IRussianTaxInfo as IRussianTaxInfoLegalPerson).OKFS = txt;
        }
        #endregion
        public static OKFSFormat Instance = new OKFSFormat();
    }

    public class OKOPFormat : ICellParser
    {
        #region ICellParser
        public string Name
        {
            get { return "ОКОПФ"; }
            set { }
        }
        public string Type
        {
            get
            {
                return OutType.LegalPerson;
            }
        }
        /// <summary>
        /// An apostrophe serves as the Id; any char works as long as it is unique in Predefined's
        /// table.
        /// </summary>
        public char Id
        {
            get { return '\''; }
        }
        public void ParseToItem(string txt, IEconomicItem em)
        {
            // Same double cast and failure rule as OKPO; the value goes to the OKOPF property.
            if (txt != "")
                (em as IRussianTaxInfo as IRussianTaxInfoLegalPerson).OKOPF = txt;
        }
        #endregion
        public static OKOPFormat Instance = new OKOPFormat();
    }


}
