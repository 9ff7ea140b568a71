/*
 * Central registry of the cell parsers for subject import. A static constructor fills named groups
 * of shared parser instances and a Hashtable from each parser's char Id to the parser.
 * PrepTableParsers exposes those groups as titled sections. Id lookups go through
 * StaticFindParserById, which ColumnFormat reaches via the lazily created singleton. The static
 * arrays and table are built once, before any member of Predefined is used.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using GALRIRIX.Economic.Import;
using System.Windows.Forms;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class Predefined : PredefinedBase
    {
        /// <summary>
        /// Created on first access to Instance; no locking surrounds the creation.
        /// </summary>
        private static Predefined instance;

        public static ICellParser[] UsualParsers;
        public static ICellParser[] NamesParsers;
        public static ICellParser[] AddressShortParsers;
        public static ICellParser[] AddressParsers;
        public static ICellParser[] SmartParsers;
        public static ICellParser[] DataFor;
        public static ICellParser[] PassportDataParsers;
        public static ICellParser[] RussianTaxInfoShortParsers;
        public static ICellParser[] RussianTaxInfoParsers;
        public static ICellParser[] BankAccountParser;
        public static ICellParser[] PersonalDataParser;
        public static ICellParser[] OrganizationInfoParser;
        public static ICellParser[] NamesForParser;
        public static ICellParser[] CustomFieldsParser;

        public static Predefined Instance
        {
            get
            {
                if (instance == null)
                {
                    instance = new Predefined();
                }
                return instance;
            }
        }

        /// <summary>
        /// Supplies an empty array to the base class for this hook, so no types are listed here;
        /// the parser groups come from the static arrays instead.
        /// </summary>
        protected override Type[] TypesUsualParsers
        {
            get
            {
                return new Type[0];
            }
        }

        /// <summary>
        /// Sections are added in this order. The address title and the name title each occur twice:
        /// first for the role markers, then for the field-level parsers.
        /// </summary>
        protected override void PrepTableParsers(TableParsers table_parsers)
        {
            List<GroupParsers> gps = new List<GroupParsers>();
            gps.Add(new GroupParsers("Обычные форматы", UsualParsers));
            gps.Add(new GroupParsers("Умные правила распознавания", SmartParsers));
            gps.Add(new GroupParsers("Данные об адресе", DataFor));
            gps.Add(new GroupParsers("Паспортные данные", PassportDataParsers));
            gps.Add(new GroupParsers("Реквизиты организации", RussianTaxInfoParsers));
            gps.Add(new GroupParsers("Банковские реквизиты", BankAccountParser));
            gps.Add(new GroupParsers("Личные данные", PersonalDataParser));
            gps.Add(new GroupParsers("Данные об организации", OrganizationInfoParser));
            gps.Add(new GroupParsers("ФИО", NamesForParser));
            gps.Add(new GroupParsers("Данные об адресе", AddressParsers));
            gps.Add(new GroupParsers("ФИО", NamesParsers));
            table_parsers.GroupParsers = gps.ToArray();
        }

        /// <summary>
        /// Delegates to the static table, so instance and static lookups always agree.
        /// </summary>
        public override ICellParser FindParserById(char id)
        {
            return StaticFindParserById(id);
        }

        /// <summary>
        /// Maps a boxed char Id to its parser; filled once in the static constructor and only read
        /// afterwards.
        /// </summary>
        static Hashtable hashtable;

        /// <summary>
        /// Every group array is assigned before the registration loops below, because those loops
        /// enumerate the arrays and a null array would throw.
        /// </summary>
        static Predefined()
        {
            hashtable = new Hashtable();

            // General subject fields; the order here is the order shown in the first section.
            UsualParsers = new ICellParser[]
                {
                    NameFormat.Instance,
                    ShortNameFormat.Instance,
                    NameToFormat.Instance,
                    EmailFormat.Instance,
                    NoteFormat.Instance,
                    PhoneFormat.Instance
                };

            // Field-level name parts, in the order last, first, middle.
            NamesParsers = new ICellParser[]
                {
                    LastNameFormat.Instance,
                    FirstNameFormat.Instance,
                    MiddleNameFormat.Instance
                };

            AddressShortParsers = new ICellParser[]
                {
                    ZipCodeFormat.Instance,
                    ProvinceFormat.Instance,
                    CityFormat.Instance,
                    AddressLineFormat.Instance
                };

            AddressParsers = new ICellParser[]
                {
                    AddressLineFormat.Instance,
                    ProvinceFormat.Instance,
                    CityFormat.Instance,
                    ZipCodeFormat.Instance,
                    StreetFormat.Instance,
                    HouseNumberFormat.Instance,
                    BuildingFormat.Instance,
                    FlatNumberFormat.Instance
                };

            // Parsers that recognise several values in one cell; PassportFullParser is registered
            // here rather than with the single-field passport parsers.
            SmartParsers = new ICellParser[]
                {
                    LastFirstMiddleNameParser.Instance,
                    AddressFullParser.Instance,
                    AddressLineParser.Instance,
                    ProvinceParser.Instance,
                    CityParser.Instance,
                    ZipCodeParser.Instance,
                    PassportFullParser.Instance

                };

            DataFor = new ICellParser[]
                {
                    AddressLegal.Instance,
                    AddressReal.Instance,
                    AddressPost.Instance
                };

            // Single-field passport parsers from PassportData, one property each.
            PassportDataParsers = new ICellParser[]
                { 
                    PassportNumberFormat.Instance,
                    PassportSeriaFormat.Instance,
                    PassportDateOutFormat.Instance,
                    PassportWhoIssuedFormat.Instance
                };

            RussianTaxInfoShortParsers = new ICellParser[]
                {
                    INNFormat.Instance,
                    KPPFormat.Instance,
                    OGRNFormat.Instance
                };

            RussianTaxInfoParsers = new ICellParser[]
                {
                    INNFormat.Instance,
                    KPPFormat.Instance,
                    OGRNFormat.Instance,
                    OKPOFormat.Instance,
                    OKVEDFormat.Instance,
                    OKFSFormat.Instance,
                    OKOPFormat.Instance
                };

            BankAccountParser = new ICellParser[]
                {
                    RSFormat.Instance,
                    NameBankFormat.Instance,
                    BIKFormat.Instance,
                    RKCFormat.Instance,
                    KSFormat.Instance
                };

            PersonalDataParser = new ICellParser[]
                { 
                    BirthDateFormat.Instance,
                    BirthPlaceFormat.Instance
                };

            OrganizationInfoParser = new ICellParser[]
                {
                    UnderFormat.Instance,
                    PositionJobFormat.Instance,
                    OrganizationFormat.Instance
                };

            NamesForParser = new ICellParser[]
                {
                    NamesNaturalFormat.Instance,
                    NamesLegalFormat.Instance
                };

            CustomFieldsParser = new ICellParser[]
                {
                    CustomFieldFormat.Instance
                };

            // Hashtable.Add throws ArgumentException when a key is already present, so every Id
            // across the registered groups must be distinct. A clash, including a parser listed in
            // two registered arrays, makes the type initializer fail, and every later use of
            // Predefined then throws TypeInitializationException.
            foreach (ICellParser p in DataFor)
                hashtable.Add(p.Id, p);

            foreach (ICellParser p in UsualParsers)
                hashtable.Add(p.Id, p);

            foreach (ICellParser p in SmartParsers)
                hashtable.Add(p.Id, p);

            foreach (ICellParser p in PassportDataParsers)
                hashtable.Add(p.Id, p);

            foreach (ICellParser p in RussianTaxInfoParsers)
                hashtable.Add(p.Id, p);

            foreach (ICellParser p in BankAccountParser)
                hashtable.Add(p.Id, p);

            foreach (ICellParser p in PersonalDataParser)
                hashtable.Add(p.Id, p);

            foreach (ICellParser p in OrganizationInfoParser)
                hashtable.Add(p.Id, p);

            foreach (ICellParser p in NamesForParser)
                hashtable.Add(p.Id, p);

            foreach (ICellParser p in AddressParsers)
                hashtable.Add(p.Id, p);

            foreach (ICellParser p in NamesParsers)
                hashtable.Add(p.Id, p);

            foreach (ICellParser p in CustomFieldsParser)
                hashtable.Add(p.Id, p);

        }

        /// <summary>
        /// Id 'G' yields a new CustomFieldFormat on every call, so each caller gets a separate
        /// instance rather than the shared CustomFieldFormat.Instance. Any other id is looked up in
        /// the table. An unknown id returns null, because the Hashtable indexer returns null for a
        /// missing key.
        /// </summary>
        public static ICellParser StaticFindParserById(char id)
        {
            if (id == 'G')
                return new CustomFieldFormat();
            return (ICellParser)hashtable[id];
        }
    }
}
