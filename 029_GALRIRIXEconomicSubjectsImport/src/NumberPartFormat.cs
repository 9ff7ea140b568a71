/*
 * Parsers for the street, house, flat and building parts of an address. Each one takes the item's
 * address list from ParsersForColumnForm.GetAddress and writes the cell text only into addresses
 * that are AddressWithExtraFields. Any other address kind in the list is passed over silently. The
 * classes share the shape of the other subject parsers: a shared Instance, a one-character Id, a
 * fixed label and the "Subject" category. An exactly empty cell writes nothing.
 */
using System;
using System.Collections.Generic;
using GALRIRIX.Common.USettings;
using GALRIRIX.Economic.Subjects.Mock;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class HouseNumberFormat : ICellParser
    {
        /// <summary>
        /// A single instance serves every row, since the parser holds no per-item fields.
        /// </summary>
        public static ICellParser Instance = new HouseNumberFormat();

        public const string _name = "Номер дома";

        public char Id
        {
            get { return 'h'; }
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
            // The cast to IFullAddressed happens before the empty check, so an item without
            // addresses fails even for a blank cell.
            IFullAddressed addressed = (IFullAddressed)em;
            if (txt != "")
            {
                System.Collections.IList all = ParsersForColumnForm.GetAddress(addressed);
                foreach (IAddress ad in all)
                {
                    // House number exists only on AddressWithExtraFields, so plain IAddress
                    // entries keep no value from this column.
                    if (ad is AddressWithExtraFields)
                    {
                        ((AddressWithExtraFields)ad).HouseNumber = txt;
                    }
                }
            }
        }
    }

    public class FlatNumberFormat : ICellParser
    {
        public static ICellParser Instance = new FlatNumberFormat();

        public const string _name = "Номер квартиры";

        public char Id
        {
            get { return 'k'; }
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
                // The whole list is walked, so every extended address of the item gets the same
                // flat number.
                System.Collections.IList all = ParsersForColumnForm.GetAddress(addressed);
                foreach (IAddress ad in all)
                {
                    // The type test skips addresses without the extra fields instead of failing on
                    // the cast.
                    if (ad is AddressWithExtraFields)
                    {
                        ((AddressWithExtraFields)ad).FlatNumber = txt;
                    }
                }
            }
        }
    }

    public class BuildingFormat : ICellParser
    {
        public static ICellParser Instance = new BuildingFormat();

        public const string _name = "Корпус";

        public char Id
        {
            get { return 'b'; }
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
                System.Collections.IList all = ParsersForColumnForm.GetAddress(addressed);
                foreach (IAddress ad in all)
                {
                    // As with house and flat, the building value goes only into addresses of the
                    // extended kind.
                    if (ad is AddressWithExtraFields)
                    {
                        ((AddressWithExtraFields)ad).Building = txt;
                    }
                }
            }
        }
    }

    public class StreetFormat : ICellParser
    {
        public static ICellParser Instance = new StreetFormat();

        public const string _name = "Улица";

        public char Id
        {
            get { return 'r'; }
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
                // If GetAddress returns an empty list, or one with no extended addresses, the
                // street is dropped without notice.
                System.Collections.IList all = ParsersForColumnForm.GetAddress(addressed);
                foreach (IAddress ad in all)
                {
                    if (ad is AddressWithExtraFields)
                    {
                        ((AddressWithExtraFields)ad).Street = txt;
                    }
                }
            }
        }
    }
}
