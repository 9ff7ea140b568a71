/*
 * Splits one combined passport cell into series, number and issuer using the regular expressions
 * supplied by PasportParser. When the split is incomplete, it falls back to storing the whole text
 * as the issuer.
 */
using System;
using System.Text.RegularExpressions;
using GALRIRIX.Economic.Subjects;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class PassportFullParser : ICellParser
    {
        #region ICellParser
        public string Name
        {
            get { return "Распознать: Данные паспорта"; }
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
            get { return 'J'; }
        }
        public void ParseToItem(string txt, IEconomicItem em)
        {
            // Items without passport data, and null or empty cells, are skipped silently, unlike
            // the single-field passport parsers that cast without a check.
            IAdditionalDataNaturalPerson np = em as IAdditionalDataNaturalPerson;
            if (np == null || string.IsNullOrEmpty(txt))
                return;
            // Each extractor writes only on a non-empty match, so a field it cannot find keeps any
            // value set earlier, for example by a separate series column.
            this.ParsePasportSeries(np, txt);
            this.ParsePasportNumber(np, txt);
            this.ParsePasportWhoIssued(np, txt);

            //Если хотя бы одно из трех полей пусто, то вписывать строку целиком в поле "кем выдан"
            if (string.IsNullOrEmpty(np.Passport.Series) ||
                string.IsNullOrEmpty(np.Passport.Number) ||
                string.IsNullOrEmpty(np.Passport.WhoIssued))
            {
                // The check reads the passport as it now stands, including values from other
                // columns. For instance, if the series and number are found but no issuer matches,
                // WhoIssued receives the full original text while the found series and number
                // stay.
                np.Passport.WhoIssued = txt;
            }

        }

        /// <summary>
        /// The match value is trimmed of commas and spaces at both ends. A match made only of those
        /// characters leaves Series unchanged.
        /// </summary>
        private void ParsePasportSeries(IAdditionalDataNaturalPerson np, string txt)
        {
            Match match=PasportParser.Series(txt);
            if (match.Success) 
            {
                string ss=match.Value;
                string s2 = ss.Trim(',', ' ');
                if (s2!="")
                    np.Passport.Series = s2;
            }
        }

        /// <summary>
        /// Same trim-and-skip rule as the series extractor, applied to the number match.
        /// </summary>
        private void ParsePasportNumber(IAdditionalDataNaturalPerson np, string txt)
        {
            Match match=PasportParser.Number(txt);
            if (match.Success) 
            {
                string ss=match.Value;
                string s2 = ss.Trim(',', ' ');
                if (s2!="")
                    np.Passport.Number = s2;
            }
        }

        /// <summary>
        /// Same trim-and-skip rule, applied to the issuer match.
        /// </summary>
        private void ParsePasportWhoIssued(IAdditionalDataNaturalPerson np, string txt)
        {
            Match match=PasportParser.WhoIssued(txt);
            if (match.Success) 
            {
                string ss=match.Value;
                string s2 = ss.Trim(',', ' ');
                if (s2!="")
                    np.Passport.WhoIssued = s2;
            }
        }
        #endregion
        /// <summary>
        /// Shared stateless instance registered in Predefined under Id 'J' among the smart parsers.
        /// </summary>
        public static PassportFullParser Instance = new PassportFullParser();
    }

}
