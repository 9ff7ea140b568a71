/*
 * Recognisers that pull address parts out of free text by using the match helpers of
 * AddressParser. The zip code, province, city and address-line parsers each take one match, trim
 * commas and spaces from its ends, and write the result into every address from
 * ParsersForColumnForm.GetAddress. AddressFullParser runs all four in sequence on one cell and
 * then checks the first address. If that check fails, it falls back to putting the whole text into
 * the address line. An ArgumentException raised while matching is shown in a message box and is
 * not rethrown.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using GALRIRIX.Economic.Import;
using GALRIRIX.Common.USettings;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class AddressFullParser : ICellParser
    {
        public static ICellParser Instance = new AddressFullParser();
        public const string _name = "Распознать: Адрес полностью";

        #region ICellParser Members

        public char Id
        {
            get { return 'I'; }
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
            // Unlike the other parsers, this one treats null the same as the empty string and
            // returns before anything runs.
            if (String.IsNullOrEmpty(txt)) return;

            // The order is zip, province, city, then address line; each call gets the untouched
            // full text, and each writes into all addresses independently.
            new ZipCodeParser().ParseToItem(txt, em);
            new ProvinceParser().ParseToItem(txt, em);
            new CityParser().ParseToItem(txt, em);
            new AddressLineParser().ParseToItem(txt, em);

            IFullAddressed addressed = (IFullAddressed)em;
            System.Collections.IList all = ParsersForColumnForm.GetAddress(addressed);
            // With no addresses there is nothing to check, and the parsers above have written
            // nothing either.
            if (all.Count > 0)
            {
                // Only the first address is checked and repaired; the other addresses keep
                // whatever the four parsers wrote.
                IAddress ad = all[0] as IAddress;
                // If any of province, city or address line failed to come out, the split is
                // treated as unreliable.
                if (String.IsNullOrEmpty(ad.Province) || String.IsNullOrEmpty(ad.City) ||
                String.IsNullOrEmpty(ad.AddressLine))
                {
                    // In that case province and city are cleared and the whole cell goes into the
                    // address line, while any zip code found earlier is kept.
                    ad.Province = String.Empty;
                    ad.City = String.Empty;
                    ad.AddressLine = txt;
                }
            }
        }

        #endregion
    }

    public class AddressLineParser : ICellParser
    {
        public static ICellParser Instance = new AddressLineParser();
        public const string _name = "Распознать: Адрес в населённом пункте";

        #region ICellParser Members

        public char Id
        {
            get { return 'A'; }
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
            Match m = null;
            try
            {
                // AddressParser.AddressLine returns a Match; a failed match leaves the addresses
                // unchanged.
                m = AddressParser.AddressLine(txt);
                if (m.Success)
                {
                    // Commas and spaces are trimmed only at the ends; if nothing is left, nothing
                    // is written.
                    string v = m.Value.Trim(new char[] { ',', ' ' });
                    if (v != "")
                    {
                        System.Collections.IList all = ParsersForColumnForm.GetAddress(addressed);
                        foreach (IAddress ad in all)
                        {
                            ad.AddressLine = v;
                        }
                    }
                }
            }
            catch (ArgumentException)
            {
                // Swallows the exception after the message, so the item keeps whatever values it
                // had before this call.
                MessageBox.Show("Ошибка синтаксиса в регекспе!");
            }
        }
        #endregion
    }

    public class ProvinceParser : ICellParser
    {
        public static ICellParser Instance = new ProvinceParser();
        public const string _name = "Распознать: Регион";

        #region ICellParser Members

        public char Id
        {
            get { return 'P'; }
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
            Match m = null;
            try
            {
                // The province match may include the zip code, which is why a second match is run
                // on its text.
                m = AddressParser.Province(txt);
                // This runs even when the province match failed, since the Value of a failed Match
                // is an empty string and the zip search then finds nothing.
                Match z = AddressParser.ZipCode(m.Value);
                if (m.Success)
                {
                    // The zip text is removed and the rest trimmed: if the province match is "Z,
                    // R" and the zip match is "Z", Replace gives ", R" and the trim leaves "R".
                    // Replace removes every occurrence of the zip text, not only the first.
                    string v = (z.Success ? m.Value.Replace(z.Value, "") : m.Value).Trim(new char[] { ',', ' ' });
                    if (v != "")
                    {
                        System.Collections.IList all = ParsersForColumnForm.GetAddress(addressed);
                        foreach (IAddress ad in all)
                        {
                            ad.Province = v;
                        }
                    }
                }
            }
            catch (ArgumentException)
            {
                MessageBox.Show("Ошибка синтаксиса в регекспе!");
            }
        }
        #endregion
    }

    public class CityParser : ICellParser
    {
        public static ICellParser Instance = new CityParser();
        public const string _name = "Распознать: Нас. пункт";

        #region ICellParser Members

        public char Id
        {
            get { return 'C'; }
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
            Match m = null;
            try
            {
                // The city match may run into the street part, so the address-line match is taken
                // from inside it.
                m = AddressParser.City(txt);
                Match a = AddressParser.AddressLine(m.Value);
                if (m.Success)
                {
                    // The address-line text is cut out and the rest trimmed: a city match "C, S"
                    // with an address-line match "S" becomes "C, " and then "C".
                    string v = (a.Success ? m.Value.Replace(a.Value, "") : m.Value).Trim(new char[] { ',', ' ' });
                    if (v != "")
                    {
                        System.Collections.IList all = ParsersForColumnForm.GetAddress(addressed);
                        foreach (IAddress ad in all)
                        {
                            ad.City = v;
                        }
                    }
                }
            }
            catch (ArgumentException)
            {
                // Any ArgumentException raised during matching ends here; the city fields keep
                // their previous values.
                MessageBox.Show("Ошибка синтаксиса в регекспе!");
            }
        }
        #endregion
    }

    public class ZipCodeParser : ICellParser
    {
        public static ICellParser Instance = new ZipCodeParser();
        public const string _name = "Распознать: Индекс";

        #region ICellParser Members

        public char Id
        {
            get { return 'Z'; }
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
            Match m = null;
            try
            {
                // The first zip code match in the text is used; the whole text is not checked.
                m = AddressParser.ZipCode(txt);
                if (m.Success)
                {
                    string v = m.Value.Trim(new char[] { ',', ' ' });
                    if (v != "")
                    {
                        System.Collections.IList all = ParsersForColumnForm.GetAddress(addressed);
                        foreach (IAddress ad in all)
                        {
                            // Every address gets the same trimmed zip code, replacing any earlier
                            // value.
                            ad.ZipCode = v;
                        }
                    }
                }
            }
            catch (ArgumentException)
            {
                // On an ArgumentException the user is told by a modal message box and parsing of
                // this cell stops without a value.
                MessageBox.Show("Ошибка синтаксиса в регекспе!");
            }
        }
        #endregion
    }
}
