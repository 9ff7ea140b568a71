/*
 * Declares two column markers with Type Names, one for an organisation head's full name and one
 * for a private person's full name. Their ParseToItem writes nothing, so they only identify
 * columns by name and Id.
 */
using System;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class NamesLegalFormat : ICellParser
    {
        public const string _name = "ФИО руководителя";
        #region ICellParser
        public string Name
        {
            get { return _name; }
            // The setter discards any value, so Name always returns the constant.
            set { }
        }
        public string Type
        {
            get
            {
                return OutType.Names;
            }
        }
        public char Id
        {
            get { return 'Y'; }
        }
        /// <summary>
        /// Leaves the item unchanged for every input, including empty or null text.
        /// </summary>
        public void ParseToItem(string txt, IEconomicItem em)
        {
        }
        #endregion
        /// <summary>
        /// Shared instance that Predefined registers under Id 'Y' in the name-role group.
        /// </summary>
        public static NamesLegalFormat Instance = new NamesLegalFormat();
    }

    public class NamesNaturalFormat : ICellParser
    {
        public const string _name = "ФИО физического лица";
        #region ICellParser
        public string Name
        {
            get { return _name; }
            set { }
        }
        public string Type
        {
            get
            {
                return OutType.Names;
            }
        }
        public char Id
        {
            get { return 'U'; }
        }
        public void ParseToItem(string txt, IEconomicItem em)
        {
        }
        #endregion
        /// <summary>
        /// Shared instance that Predefined registers under Id 'U' alongside the legal-head marker.
        /// </summary>
        public static NamesNaturalFormat Instance = new NamesNaturalFormat();
    }

}
