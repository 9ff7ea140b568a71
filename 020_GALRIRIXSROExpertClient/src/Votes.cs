/*
 * Defines serializable value classes for addresses, passports, accounts, documents, contracts, and
 * events given by date or by text. Document is the base of Contract, and AccreditedContract
 * extends Contract with a deduction, a funding source and read-only Dg properties over its fields.
 * FuzzyEvent records an end either as a strict date or as free text. Contract.FmtRequisities joins
 * kind, number, dates and that event into one line. Unset dates default to DateTime.MinValue, and
 * several members rely on DateTimeUtil to detect or normalize them.
 */
using System;

namespace GALRIRIX.SROExpert.Client
{
	/// <summary>
	/// Postal address with four string parts, each defaulting to empty rather than null.
	/// </summary>
	[Serializable]
	public class Address
	{
		public string zipCode = string.Empty;
		public string line = string.Empty;
		public string city = string.Empty;
		public string region = string.Empty;

		public Address()
		{
		}

		public Address(string mZipCode, string mLine, string mCity, string mRegion)
		{
			zipCode = mZipCode;
			line = mLine;
			city = mCity;
			region = mRegion;
		}

		/// <summary>
		/// Compares all four parts with ordinal string equality. This overload takes an Address, so
		/// it does not replace object.Equals, and a null argument throws NullReferenceException.
		/// </summary>
		public bool Equals(Address address)
		{
			return 
				this.zipCode == address.zipCode &&
				this.line == address.line &&
				this.city == address.city &&
				this.region == address.region;
		}

        /// <summary>
        /// Static upper-case list of region names, shared by all Address instances.
        /// </summary>
        public static string[] regions = { 
                                             "АДЫГЕЯ РЕСПУБЛИКА", 
                                             "АЛТАЙ РЕСПУБЛИКА",
                                             "АЛТАЙСКИЙ КРАЙ",
                                             "АМУРСКАЯ ОБЛАСТЬ",
                                             "АРХАНГЕЛЬСКАЯ ОБЛАСТЬ",
                                             "АСТРАХАНСКАЯ ОБЛАСТЬ",
                                             "БАЙКОНУР",
                                             "БАШКОРТОСТАН РЕСПУБЛИКА",
                                             "БЕЛГОРОДСКАЯ ОБЛАСТЬ",
                                             "БРЯНСКАЯ ОБЛАСТЬ",
                                             "БУРЯТИЯ РЕСПУБЛИКА",
                                             "ВЛАДИМИРСКАЯ ОБЛАСТЬ",
                                             "ВОЛГОГРАДСКАЯ ОБЛАСТЬ",
                                             "ВОЛОГОДСКАЯ ОБЛАСТЬ",
                                             "ВОРОНЕЖСКАЯ ОБЛАСТЬ",
                                             "ДАГЕСТАН РЕСПУБЛИКА",
                                             "ИВАНОВСКАЯ ОБЛАСТЬ",
                                             "ИНГУШЕТИЯ РЕСПУБЛИКА",
                                             "ИРКУТСКАЯ ОБЛАСТЬ",
                                             "КАБАРДИНО-БАЛКАРСКАЯ РЕСПУБЛИКА",
                                             "КАЛИНИНГРАДСКАЯ ОБЛАСТЬ",
                                             "КАЛМЫКИЯ РЕСПУБЛИКА",
                                             "КАЛУЖСКАЯ ОБЛАСТЬ",
                                             "КАМЧАТСКАЯ ОБЛАСТЬ",
                                             "КАРАЧАЕВО-ЧЕРКЕССКАЯ РЕСПУБЛИКА",
                                             "КАРЕЛИЯ РЕСПУБЛИКА",
                                             "КЕМЕРОВСКАЯ ОБЛАСТЬ",
                                             "КИРОВСКАЯ ОБЛАСТЬ",
                                             "КОМИ РЕСПУБЛИКА",
                                             "КОСТРОМСКАЯ ОБЛАСТЬ",
                                             "КРАСНОДАРСКИЙ КРАЙ",
                                             "КРАСНОЯРСКИЙ КРАЙ",
                                             "КУРГАНСКАЯ ОБЛАСТЬ",
                                             "КУРСКАЯ ОБЛАСТЬ",
                                             "ЛЕНИНГРАДСКАЯ ОБЛАСТЬ",
                                             "ЛИПЕЦКАЯ ОБЛАСТЬ",
                                             "МАГАДАНСКАЯ ОБЛАСТЬ",
                                             "МАРИЙ ЭЛ РЕСПУБЛИКА",
                                             "МОРДОВИЯ РЕСПУБЛИКА",
                                             "МОСКВА",
                                             "МОСКОВСКАЯ ОБЛАСТЬ",
                                             "МУРМАНСКАЯ ОБЛАСТЬ",
                                             "НИЖЕГОРОДСКАЯ ОБЛАСТЬ",
                                             "НОВГОРОДСКАЯ ОБЛАСТЬ",
                                             "НОВОСИБИРСКАЯ ОБЛАСТЬ",
                                             "ОМСКАЯ ОБЛАСТЬ",
                                             "ОРЕНБУРГСКАЯ ОБЛАСТЬ",
                                             "ОРЛОВСКАЯ ОБЛАСТЬ",
                                             "ПЕНЗЕНСКАЯ ОБЛАСТЬ",
                                             "ПЕРМСКАЯ ОБЛАСТЬ",
                                             "ПРИМОРСКИЙ КРАЙ",
                                             "ПСКОВСКАЯ ОБЛАСТЬ",
                                             "РОСТОВСКАЯ ОБЛАСТЬ",
                                             "РЯЗАНСКАЯ ОБЛАСТЬ",
                                             "САМАРСКАЯ ОБЛАСТЬ",
                                             "САНКТ-ПЕТЕРБУРГ",
                                             "САРАТОВСКАЯ ОБЛАСТЬ",
                                             "САХА (ЯКУТИЯ) РЕСПУБЛИКА",
                                             "САХАЛИНСКАЯ ОБЛАСТЬ",
                                             "СВЕРДЛОВСКАЯ ОБЛАСТЬ",
                                             "СЕВЕРНАЯ ОСЕТИЯ-АЛАНИЯ РЕСПУБЛИКА",
                                             "СМОЛЕНСКАЯ ОБЛАСТЬ",
                                             "СТАВРОПОЛЬСКИЙ КРАЙ",
                                             "ТАМБОВСКАЯ ОБЛАСТЬ",
                                             "ТАТАРСТАН РЕСПУБЛИКА",
                                             "ТВЕРСКАЯ ОБЛАСТЬ",
                                             "ТОМСКАЯ ОБЛАСТЬ",
                                             "ТУЛЬСКАЯ ОБЛАСТЬ",
                                             "ТЫВА РЕСПУБЛИКА",
                                             "ТЮМЕНСКАЯ ОБЛАСТЬ",
                                             "УДМУРТСКАЯ РЕСПУБЛИКА",
                                             "УЛЬЯНОВСКАЯ ОБЛАСТЬ",
                                             "ХАБАРОВСКИЙ КРАЙ",
                                             "ХАКАСИЯ РЕСПУБЛИКА",
                                             "ЧЕЛЯБИНСКАЯ ОБЛАСТЬ",
                                             "ЧЕЧЕНСКАЯ РЕСПУБЛИКА",
                                             "ЧИТИНСКАЯ ОБЛАСТЬ",
                                             "ЧУВАШСКАЯ РЕСПУБЛИКА",
                                             "ЯРОСЛАВСКАЯ ОБЛАСТЬ",
                                             "ЧУКОТСКАЯ ОБЛАСТЬ"
                                         };
	}

    /// <summary>
    /// Three string fields, empty by default; the second constructor sets them as given.
    /// </summary>
    [Serializable]
    public class Passport
    {
        public string series = string.Empty, number = string.Empty, given = string.Empty;
        
        public Passport()
        {
        }

        public Passport(string series, string number, string given)
        {
            this.series = series;
            this.number = number;
            this.given = given;
        }
    }

    /// <summary>
    /// Currency code constants; Account uses RUR as its default.
    /// </summary>
    public class Valuta
    {
        public const string RUR = "RUR";
        public const string USD = "USD";
        public const string EUR = "EUR";

        public Valuta()
        {
        }
    }

    [Serializable]
    public class Account
    { 
        /// <summary>
        /// KASSA has value 0, so it is the default of the type field.
        /// </summary>
        public enum AccountType : int
        {
            KASSA, BANKACCOUNT, OTHERS
        };

        public AccountType type;
        /// <summary>
        /// Currency code, RUR unless a constructor sets it.
        /// </summary>
        public string valuta = Valuta.RUR;

        public Account()
        {
        }

        public Account(AccountType type)
        {
            this.type = type;
        }

        public Account(AccountType type, string valuta)
        {
            this.type = type;
            this.valuta = valuta;
        }
    }

    /// <summary>
    /// The two-argument constructor sets only bank and rs, so type stays KASSA and valuta stays
    /// RUR.
    /// </summary>
    [Serializable]
    public class BankAccount : Account
    {
        public Bank bank;
        public string rs = string.Empty;

        public BankAccount()
        {
        }

        public BankAccount(Bank bank, string rs)
        {
            this.bank = bank;
            this.rs = rs;
        }
    }

	/// <summary>
	/// Base record whose string fields default to empty and whose date defaults to
	/// DateTime.MinValue.
	/// </summary>
	[Serializable]
	public class Document
	{
		public string kind = string.Empty;
		public string number = string.Empty;
		public DateTime date = DateTime.MinValue;
		public string requisites = string.Empty;
		public string subject = string.Empty;
		public string notes = string.Empty;

        public Document()
        {
        }

        public Document(string number, DateTime date, string subject)
        {
            this.number = number;
            this.date = date;
            this.subject = subject;
        }

        /// <summary>
        /// Zero ticks, the same instant as DateTime.MinValue. AccreditedContract's short
        /// constructor passes it, so the date stays unset.
        /// </summary>
        internal static DateTime NULLDATE = new DateTime(0);
	}


    /// <summary>
    /// End of a period, given either as an exact date or as free text; type says which field is
    /// meaningful.
    /// </summary>
    [Serializable]
    public class FuzzyEvent
    {
        public enum EventTypeEnum : int
        {
            /// <summary>
            /// The parameterless constructor gives UNDEF, the date constructor gives STRICT and the
            /// text constructor gives FUZZY.
            /// </summary>
            UNDEF = 0, STRICT = 1, FUZZY = 2
        };

        public EventTypeEnum type = EventTypeEnum.UNDEF;
        public DateTime date = DateTime.MinValue;
        public string desc = string.Empty;

        public FuzzyEvent()
        {
        }

        public FuzzyEvent(DateTime date)
        {
            this.type = EventTypeEnum.STRICT;
            this.date = date;
        }

        public FuzzyEvent(string desc)
        {
            this.type = EventTypeEnum.FUZZY;
            this.desc = desc;
        }

        /// <summary>
        /// Passes date by reference so DateTimeUtil can replace it in place.
        /// </summary>
        public void NormalizeNullDates()
        {
            DateTimeUtil.NormalizeNullDate(ref this.date);
        }
    }

    [Serializable]
    public class Contract : Document
    {
        public enum RegularityEnum : int { LUMPSUM, MONTHLY }

        public DateTime starting = DateTime.MinValue;
        public FuzzyEvent expiration = new FuzzyEvent();
        public decimal amount = 0.00M;
        public RegularityEnum regularity = RegularityEnum.LUMPSUM;
        /// <summary>
        /// May be null. NormalizeNullDates checks for this, but AccreditedContract's Dg
        /// counter-agent properties do not.
        /// </summary>
        public EconomicMember contractor = null;

        public Contract()
        {
        }

        /// <summary>
        /// Normalizes starting and the expiration date, then the contractor's dates when a
        /// contractor is set.
        /// </summary>
        public void NormalizeNullDates()
        {
            DateTimeUtil.NormalizeNullDate(ref this.starting);
            expiration.NormalizeNullDates();

            if(this.contractor != null)
            {
                contractor.NormalizeNullDates();
            }
        }

        public Contract(string number, DateTime date, string subject, decimal amount, EconomicMember contractor)
            : base(number, date, subject)
        {
            this.amount = amount;
            this.contractor = contractor;
        }

        /// <summary>
        /// Builds the text in this order: kind plus a space, '№ ' plus number, date, starting, then
        /// expiration. Empty strings and dates that DateTimeUtil.IsMinValue accepts are skipped.
        /// Example: with empty kind, number '5/01', both dates set and a strict expiration, the
        /// result is '№ 5/01 &lt;date&gt; &lt;date&gt; по &lt;date&gt;'.
        /// </summary>
        public string FmtRequisities()
        {
            string res = string.Empty;
            
            if(kind != string.Empty)            
            {
                res += kind + " ";
            }
            
            if(number != string.Empty)
            {
                res += "№ " + number;
            }

            res = FmtDateTime(res, "", date);
            res = FmtDateTime(res, "", starting);

            // UNDEF adds nothing. Any other type first adds a separating space when res already
            // has text.
            if (expiration.type != FuzzyEvent.EventTypeEnum.UNDEF)
            {
                if (res != string.Empty) res += " ";
                // STRICT prints 'по ' and the formatted date; FUZZY prints only its description.
                if (expiration.type == FuzzyEvent.EventTypeEnum.STRICT)
                {
                    res += @"по " + DateTimeUtil.FormatDate(expiration.date);
                }
                else
                {
                    res += expiration.desc;
                }
            }

            return res;
        } 

        /// <summary>
        /// Appends txt and the formatted date, adding a leading space only when res already has
        /// text. A minimum date returns res unchanged. Both callers pass an empty txt.
        /// </summary>
        private static string FmtDateTime(string res, string txt, DateTime date)
        {
            if (!DateTimeUtil.IsMinValue(date))
            {
                if (res != string.Empty)
                {
                    res += " ";
                }
                res += (txt + DateTimeUtil.FormatDate(date));
            }
            return res;

        }


    }
	
       
	[Serializable]
	public class AccreditedContract : Contract
	{
		public decimal deduction = 0.00M;
        public string foundigSource = string.Empty;

        public string DgSubject
        {
            get
            {
                return this.subject;
            }
        }

        /// <summary>
        /// Reads contractor, so it throws NullReferenceException when contractor is null, as it is
        /// after the parameterless constructor.
        /// </summary>
        public string DgCounterAgent
        {
            get
            {
                return contractor.Shortname;
            }
        }

        public string DgCounterAgentFull
        {
            get
            {
                return contractor.Fullname;
            }
        }

        public decimal DgDeduction
        {
            get
            {
                return this.deduction;
            }
        }

        public decimal DgAmount
        {
            get
            {
                return this.amount;
            }
        }

        public string DgSource
        {
            get
            {
                return this.foundigSource;
            }
        }

        /// <summary>
        /// Recomputed from FmtRequisities on every read.
        /// </summary>
        public string DgContract
        {
            get
            {
                return FmtRequisities();
            }
        }

		public AccreditedContract()
		{
		}

		public AccreditedContract(string number, DateTime date, string subject, decimal amount, EconomicMember contractor, decimal deduction)
			: base(number, date, subject, amount, contractor)
		{
			this.deduction = deduction;
		}

        /// <summary>
        /// Used for planned deals. Number is empty and date is NULLDATE, so FmtRequisities prints
        /// neither unless they are set later.
        /// </summary>
        public AccreditedContract(EconomicMember contractor, string subject, decimal amount, decimal deduction)
            : base(string.Empty, Document.NULLDATE, subject, amount, contractor)
        {
            this.deduction = deduction;
        }
	}
}
