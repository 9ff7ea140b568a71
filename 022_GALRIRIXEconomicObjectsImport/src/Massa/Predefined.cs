/*
 * Provides the massa parser sets: one for material assets, one for cash, one for VAT and one for
 * debtor debts. GetPredefined picks a set by checking which massa interface a type implements, and
 * each set is a singleton. Each set lists its parser types in TypesUsualParsers. Each parser
 * carries a one-letter id, a caption and an out-type name, and its ApplyValue casts the item to
 * that set's interface before assigning one property. The same letter can mean different fields in
 * different sets ('c' is quantity for assets and the amount elsewhere), so a lookup by id only
 * makes sense within the chosen set.
 */
using System;
using System.Linq;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
	/// <summary>
	/// Shared base of the four sets. It adds the custom-field case to the id lookup and the choice
	/// of set by type.
	/// </summary>
	public abstract class PredefinedMassa : PredefinedBase
	{

		/// <summary>
		/// Id 'G' creates a new CustomFieldFormat each time; any other id goes to this set's
		/// TableParsers.HashParsers.
		/// </summary>
		public override ICellParser FindParserById( char id )
		{
			if( id == 'G' )
				return new CustomFieldFormat();
			return TableParsers.HashParsers[id];
		}

		/// <summary>
		/// type_massa must not be null, since GetInterfaces is called on it directly.
		/// </summary>
		public static PredefinedMassa GetPredefined(Type type_massa)
		{
			// Adds the type itself so that passing an interface such as typeof(IMassaCash)
			// matches, since GetInterfaces on an interface does not return that interface.
			Type[] interfaces = type_massa.GetInterfaces().Concat(new[] { type_massa }).ToArray();

			// The order decides ties: a type that implements both IMassaObject and IMassaCash gets
			// the asset set, because that check comes first.
			if (interfaces.Contains(typeof(IMassaObject))) return PredefinedObject.Instance;
			if (interfaces.Contains(typeof(IMassaCash))) return PredefinedCash.Instance;
			if (interfaces.Contains(typeof(IMassaNDS))) return PredefinedNDS.Instance;
			if (interfaces.Contains(typeof(IMassaDeptorsDebt))) return PredefinedDeptorsDebt.Instance;

			// A type that implements none of the four interfaces falls back to the asset set.
			return PredefinedObject.Instance;
		}

	}

    // Материальная ценность
    public class PredefinedObject : PredefinedMassa
    {
        private static PredefinedObject instance;
        /// <summary>
        /// Each set is created on first access, and GetPredefined returns that same instance
        /// afterwards.
        /// </summary>
        public static PredefinedObject Instance { get { return instance ?? (instance = new PredefinedObject() ); } }

        /// <summary>
        /// The ids here are z, x, i, o, c, a, s, d, f, g, h, j, k, l and n. They are all different
        /// and none is 'G', so each column letter maps to exactly one parser of this set.
        /// </summary>
        protected override Type[] TypesUsualParsers { get
                                 {
                                     return new[]
                                     {
										typeof (NumberFormat),
                                        typeof(NameFormat),
                                        typeof(InventoryNumberFormat),
                                        typeof(MadeYearFormat),
                                        typeof(QuantityFormat),
                                        typeof(QuantityUnitFormat),
                                        typeof(PriceBalanceFormat),
                                        typeof(PricePermanentFormat),
                                        typeof(PriceEstimationFormat),
                                        typeof(WriteOffDateFormat),
                                        typeof(WriteOffReasonFormat),
                                        typeof(PriceSoldFormat),
                                        typeof(SoldContractNumberFormat),
                                        typeof(SoldDateFormat),
                                        typeof(NoteFormat)
									 };
                                 }    }

        // Инвентарный номер
        public class InventoryNumberFormat : TextParser
        {
            /// <summary>
            /// Each nested parser casts the item to IMassaObject, so it can only fill items of that
            /// interface; any other item throws InvalidCastException.
            /// </summary>
            public InventoryNumberFormat() : base('i', "Инвертарный номер", "MassaObject") { }
            protected override void ApplyValue(string txt, IEconomicItem em)
            {
                ((IMassaObject)em).InventoryNumber = txt;
            }
        }

        // Год выпуска
        public class MadeYearFormat : IntParser
        {
            /// <summary>
            /// Read through IntParser, so the year is stored as a whole number.
            /// </summary>
            public MadeYearFormat() : base('o', "Год выпуска", "MassaObject") { }
            protected override void ApplyValue(int value, IEconomicItem em)
            {
                ((IMassaObject)em).MadeYear = value;
            }
        }

        // Количество
        public class QuantityFormat : DoubleParser
        {
            /// <summary>
            /// Quantity is parsed as a double, so fractional amounts such as 2.5 are kept.
            /// </summary>
            public QuantityFormat() : base('c', "Количество", "MassaObject") { }
            protected override void ApplyValue(double value, IEconomicItem em)
            {
                ((IMassaObject)em).Quantity = value;
            }
        }

        // Единицы измерения
        public class QuantityUnitFormat : TextParser
        {
            public QuantityUnitFormat() : base('a', "Единица измерения", "MassaObject") { }
            protected override void ApplyValue(string txt, IEconomicItem em)
            {
                ((IMassaObject)em).QuantityUnit = txt;
            }
        }

        // Первоначальная стоимость
        public class PriceBalanceFormat : DoubleParser
        {
            public PriceBalanceFormat() : base('s', "Первоначальная стоимость", "Massa") { }
            protected override void ApplyValue(double value, IEconomicItem em)
            {
                ((IMassaObject)em).PriceBalance = value;
            }
        }

        // Остаточная стоимость
        public class PricePermanentFormat : DoubleParser
        {
            public PricePermanentFormat() : base('d', "Остаточная стоимость", "MassaObject") { }
            protected override void ApplyValue(double value, IEconomicItem em)
            {
                ((IMassaObject)em).PricePermanent = value;
            }
        }

        // Оценоная стоимость
        public class PriceEstimationFormat : DoubleParser
        {
            public PriceEstimationFormat() : base('f', "Оценоная стоимость", "MassaObject") { }
            protected override void ApplyValue(double value, IEconomicItem em)
            {
                ((IMassaObject)em).PriceEstimation = value;
            }
        }

        // Дата списания
        public class WriteOffDateFormat : DateParser
        {
            /// <summary>
            /// DateParser turns the cell into a DateTime before ApplyValue stores it.
            /// </summary>
            public WriteOffDateFormat() : base('g', "Дата списания", "MassaObject") { }
            protected override void ApplyValue(DateTime value, IEconomicItem em)
            {
                ((IMassaObject)em).WriteOffDate = value;
            }
        }

        // Основание списания
        public class WriteOffReasonFormat : TextParser
        {
            public WriteOffReasonFormat() : base('h', "Основание списания", "MassaObject") { }
            protected override void ApplyValue(string txt, IEconomicItem em)
            {
                ((IMassaObject)em).WriteOffReason = txt;
            }
        }

        // Цена продажи
        public class PriceSoldFormat : DoubleParser
        {
            public PriceSoldFormat() : base('j', "Цена продажи", "MassaObject") { }
            protected override void ApplyValue(double value, IEconomicItem em)
            {
                ((IMassaObject)em).PriceSold = value;
            }
        }
        // Номер договора продажи
        public class SoldContractNumberFormat : TextParser
        {
            public SoldContractNumberFormat() : base('k', "Номер договора продажи", "MassaObject") { }
            protected override void ApplyValue(string txt, IEconomicItem em)
            {
                ((IMassaObject)em).SoldContractNumber = txt;
            }
        }
        // Дата договора продажи
        public class SoldDateFormat : DateParser
        {
            public SoldDateFormat() : base('l', "Дата договора продажи", "MassaObject") { }
            protected override void ApplyValue(DateTime value, IEconomicItem em)
            {
                ((IMassaObject)em).SoldDate = value;
            }
        }
    }

    // Денежные средства
    public class PredefinedCash : PredefinedMassa
    {
        private static PredefinedCash instance;
        /// <summary>
        /// Created on first access and reused afterwards.
        /// </summary>
        public static PredefinedCash Instance { get { return instance ?? (instance = new PredefinedCash()); } }

        protected override Type[] TypesUsualParsers
        {
            get
            {
                // Same four ids as the VAT set (z, x, c, n). Here AmountFormat means the nested
                // PredefinedCash.AmountFormat, which writes to IMassaCash.
                return new[]
                {
					typeof (NumberFormat),
                    typeof(NameFormat),
                    typeof(AmountFormat),
                    typeof(NoteFormat)
				};
            }
        }

        // Сумма
        public class AmountFormat : DoubleParser
        {
            /// <summary>
            /// Shares id 'c' and the Сумма caption with the other sets' amount parsers. It differs
            /// by casting to IMassaCash.
            /// </summary>
            public AmountFormat() : base('c', "Сумма", "MassaObject") { }
            protected override void ApplyValue(double value, IEconomicItem em)
            {
                ((IMassaCash)em).Amount = value;
            }
        }
    }


    // НДС
    public class PredefinedNDS : PredefinedMassa
    {
        private static PredefinedNDS instance;
        /// <summary>
        /// Created on first access and reused afterwards.
        /// </summary>
        public static PredefinedNDS Instance { get { return instance ?? (instance = new PredefinedNDS()); } }

        protected override Type[] TypesUsualParsers
        {
            get
            {
                return new[]
                {
					typeof (NumberFormat),
                    typeof(NameFormat),
                    typeof(AmountFormat),
                    typeof(NoteFormat)
				};
            }
        }

        // Сумма
        public class AmountFormat : DoubleParser
        {
            /// <summary>
            /// Casts the item to IMassaNDS, so only VAT items can take this value.
            /// </summary>
            public AmountFormat() : base('c', "Сумма", "MassaNDS") { }
            protected override void ApplyValue(double value, IEconomicItem em)
            {
                ((IMassaNDS)em).Amount = value;
            }
        }
    }


    // Задолженность дебиторов
    public class PredefinedDeptorsDebt : PredefinedMassa
    {
        private static PredefinedDeptorsDebt instance;
        /// <summary>
        /// Created on first access and reused afterwards.
        /// </summary>
        public static PredefinedDeptorsDebt Instance { get { return instance ?? (instance = new PredefinedDeptorsDebt()); } }

        protected override Type[] TypesUsualParsers
        {
            get
            {
                // The ids here are z, l, x, v, c, b, m and n, all different. NameFormat is not in
                // this list, so 'x' means the debtor address in this set.
                return new[]
                {
					typeof (NumberFormat),
                    typeof(DebitorFormat),
                    typeof(DebitorAddressFormat),
                    typeof(INNFormat),
                    typeof(AmountFormat),
                    typeof(DateFormat),
                    typeof(AssessedValueFormat),
                    typeof(NoteFormat)
				};
            }
        }

        // Дебитор
        public class DebitorFormat : TextParser
        {
            /// <summary>
            /// Each nested parser here casts the item to IMassaDeptorsDebt before assigning the
            /// field.
            /// </summary>
            public DebitorFormat() : base('l', "Дебитор", "MassaDeptorsDebt") { }
            protected override void ApplyValue(string txt, IEconomicItem em)
            {
                ((IMassaDeptorsDebt)em).Debitor = txt;
            }
        }
        // Адрес дебитора
        public class DebitorAddressFormat : TextParser
        {
            public DebitorAddressFormat() : base('x', "Адрес дебитора", "MassaDeptorsDebt") { }
            protected override void ApplyValue(string txt, IEconomicItem em)
            {
                ((IMassaDeptorsDebt)em).DebitorAddress = txt;
            }
        }
        // ИНН
        public class INNFormat : TextParser
        {
            /// <summary>
            /// Kept as text, so the identifier keeps its exact characters, including leading zeros.
            /// </summary>
            public INNFormat() : base('v', "ИНН", "MassaDeptorsDebt") { }
            protected override void ApplyValue(string txt, IEconomicItem em)
            {
                ((IMassaDeptorsDebt)em).INN = txt;
            }
        }

        // Сумма
        public class AmountFormat : DoubleParser
        {
            public AmountFormat() : base('c', "Сумма", "MassaDeptorsDebt") { }
            protected override void ApplyValue(double value, IEconomicItem em)
            {
                ((IMassaDeptorsDebt)em).Amount = value;
            }
        }

        // Дата возникновения
        public class DateFormat : DateParser
        {
            /// <summary>
            /// The date the debt arose, parsed by DateParser and stored as a DateTime.
            /// </summary>
            public DateFormat() : base('b', "Дата возникновения", "MassaDeptorsDebt") { }
            protected override void ApplyValue(DateTime value, IEconomicItem em)
            {
                ((IMassaDeptorsDebt)em).Date = value;
            }
        }
        /// <summary>
        /// Parsed as a double and stored in AssessedValue, under id 'm'.
        /// </summary>
        public class AssessedValueFormat : DoubleParser
        {
            public AssessedValueFormat() : base('m', "Оценочная стоимость", "MassaDeptorsDebt") { }
            protected override void ApplyValue(double value, IEconomicItem em)
            {
                ((IMassaDeptorsDebt)em).AssessedValue = value;
            }
        }
    }

}
