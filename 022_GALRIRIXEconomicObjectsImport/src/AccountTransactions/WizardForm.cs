/*
 * Defines the account-transaction import, which reads spreadsheet columns into IAccountTransaction
 * items. Settings serializes a list of ColumnFormat entries. Each entry resolves its parser by a
 * one-letter id through the shared Predefined instance. Predefined offers thirteen parser classes,
 * and each one writes a cell value into one property of the item. TypeSpecificationStatic checks a
 * file extension against the file types listed in Settings. WizardForm builds the step assembly
 * that runs the wizard, giving it the ImportSettings it received.
 */
using System;
using System.Collections;
using System.Xml.Serialization;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Import.Xls;

namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
	/// <summary>
	/// Adds nothing to OptionsBase: both the copy constructor and Load pass the source straight to
	/// OptionsBase.Load.
	/// </summary>
	[Serializable]
	public class Options : OptionsBase
	{
		public Options() { }
		public Options( Options o ) { Load( o ); }
		public void Load( Options o )
		{
			base.Load( o );
		}
	}

	/// <summary>
	/// The XmlInclude attributes let XmlSerializer write and read the derived ColumnFormat and
	/// Options types that are stored in base-typed members.
	/// </summary>
	[Serializable]
	[XmlRoot( Namespace = "Settings" )]
	[XmlInclude( typeof( ColumnFormat ) )]
	[XmlInclude( typeof( Options ) )]
	public class Settings : SettingsBase
	{
		public Settings()
		{
			options = new Options();
		}
		/// <summary>
		/// Exposes the inherited columns list for XML, written as a ColumnFormats element whose
		/// items deserialize as ColumnFormat.
		/// </summary>
		[XmlArrayItem( typeof( ColumnFormat ) )]
		[XmlArray( ElementName = "ColumnFormats" )]
		public ArrayList columns_for_save { get { return columns; } set { columns = value; } }
		/// <summary>
		/// The getter casts the inherited options to Options, so the stored value must be an
		/// Options; the constructor sets one by default.
		/// </summary>
		[XmlElement( "options" )]
		public Options options_for_save { get { return (Options)options; } set { options = value; } }
		public override void FixParsers()
		{
			base.FixParsers();
		}
		[XmlIgnore]
		public override ArrayList Possibilities { get { return PossibilitiesStatic; } }
		private static ArrayList PossibilitiesStatic_;
		/// <summary>
		/// Created on first access with a single Xls Specification and then shared by every
		/// Settings instance and by TypeSpecificationStatic.
		/// </summary>
		public static ArrayList PossibilitiesStatic
		{
			get
			{
				if( PossibilitiesStatic_ == null )
				{
					PossibilitiesStatic_ = new ArrayList();
                    PossibilitiesStatic_.Add(new GALRIRIX.Economic.Import.Xls.Specification());
				}
				return PossibilitiesStatic_;
			}
		}
		public override ColumnFormatBase CreateColumn() { return new ColumnFormat(); }
		/// <summary>
		/// Hides SettingsBase.Load so callers get a typed Settings; the cast holds because this
		/// type is passed to the base loader.
		/// </summary>
		public static new Settings Load( string filename ) { return (Settings)SettingsBase.Load( filename, typeof( Settings ) ); }
	}

	[Serializable]
	public class ColumnFormat : ColumnFormatBase
	{
		public ColumnFormat() { }
		public ColumnFormat( string name, ArrayList parsers, bool mandatory ) : base( name, parsers, mandatory ) { }
		/// <summary>
		/// Every column of this import looks up its parser in the one Predefined instance, by the
		/// id letter stored with the column.
		/// </summary>
		public override ICellParser FindParserById( char id ) { return Predefined.Instance.FindParserById( id ); }
	}

    public abstract class TypeSpecificationStatic
    {
        /// <summary>
        /// Returns true when the extension matches a FileTypeSpecification in PossibilitiesStatic,
        /// ignoring case and surrounding spaces; entries of other types are skipped.
        /// </summary>
        public static bool IsExtensionOfImport(string extension)
        {
            string ext = extension.Trim().ToLower();
            foreach (var ps in Settings.PossibilitiesStatic)
            {
                if (ps is FileTypeSpecification)
                {
                    string extps = (ps as FileTypeSpecification).Extension.Trim().ToLower();
                    // Accepts the extension with or without a leading dot: for an Extension of
                    // "xls", both " XLS" and ".xls" match. An Extension that already starts with a
                    // dot matches only the dotted input.
                    if (ext == extps || ext == '.' + extps) return true;
                }
            }
        	return false;
        }
    }
    public class Predefined : PredefinedBase
    {
        private static Predefined instance;
        /// <summary>
        /// Created on first access and reused afterwards.
        /// </summary>
        public static Predefined Instance { get { return instance ?? (instance = new Predefined()); } }

        /// <summary>
        /// Id 'G' returns a fresh CustomFieldFormat on every call; any other id is looked up in
        /// TableParsers.HashParsers.
        /// </summary>
        public override ICellParser FindParserById(char id)
        {
            if (id == 'G')
                return new CustomFieldFormat();
            return TableParsers.HashParsers[id];
        }

        /// <summary>
        /// The id letters in this list (f, a, t, c, d, s, i, o, j, b, m, v, n) are all different,
        /// and none of them is 'G', so the custom-field case in FindParserById never hides one of
        /// these parsers.
        /// </summary>
        protected override Type[] TypesUsualParsers
        {
            get
            {
                return new[]
                           {
							   typeof (DateDocumentFormat),
							   typeof (NumberFormat),
							   typeof (TypeDocumentFormat),
							   typeof (ContactFormat),
							   typeof (DateTransactionFormat),
							   typeof (AccountFormat),
							   typeof (IncomeFormat),
							   typeof (OutcomeFormat),
							   typeof (IncomeOutcomeFormat),
							   typeof (CategoryFormat),
							   typeof (SubCategoryFormat),		
							   typeof (BasePaymentFormat),		
							   typeof (NoteFormat)
						   };
            }
        }
    }

    /// <summary>
    /// The three names match the third constructor argument passed by the parsers below.
    /// </summary>
    public class OutType : OutTypeBase
	{
		public const string AccountTransaction = "AccountTransaction";
		public const string Income = "Income";
		public const string Outcome = "Outcome";
	}

    public class CustomFieldFormat : CustomFieldFormatBase
    {
		public CustomFieldFormat() { }
		public CustomFieldFormat( string name ) : base( name ) { _name = name; }
        /// <summary>
        /// Does nothing for items without ICustomFields. Otherwise it adds the trimmed text as a
        /// field named after this column.
        /// </summary>
        public override void ParseToItem( string txt, IEconomicItem em )
        {
            if (em is ICustomFields)
            {
                var ef = em as ICustomFields;
                // The first column with a given name wins: if a field named "Color" already
                // exists, a later "Color" column leaves it unchanged.
                foreach (ICustomField f in ef.CustomFields) if (f.Name == _name) return;

                ef.CustomFields.Add( new CustomField(_name, txt.Trim()) );
			}
        }
	}


	// Заметки
	public class NoteFormat : TextParser
	{
		/// <summary>
		/// Overrides no ApplyValue, so the text is handled only by TextParser's own behaviour.
		/// </summary>
		public NoteFormat() : base( 'n', "Примечания", "AccountTransaction" )
		{ }
	}
	// Контрагент
	public class ContactFormat : TextParser
	{
		public ContactFormat() : base( 'c', "Контрагент", "AccountTransaction" ) { }
		protected override void ApplyValue( string txt, IEconomicItem em )
		{
			(em as IAccountTransaction).Contact = txt;
		}
	}
	// Тип документа
	public class TypeDocumentFormat : TextParser
	{
		public TypeDocumentFormat() : base( 't', "Тип документа", "AccountTransaction" )
		{ }
		protected override void ApplyValue( string txt, IEconomicItem em )
		{
			( em as IAccountTransaction ).DocumentType = txt;
		}
	}
	// Номер документа
	public class NumberFormat : TextParser
	{
		public NumberFormat() : base( 'a', "Номер документа", "AccountTransaction" )
		{ }
		protected override void ApplyValue( string txt, IEconomicItem em )
		{
			( em as IAccountTransaction ).DoumentNumber = txt;
		}
	}
	// Счет
	public class AccountFormat : TextParser
	{
		public AccountFormat() : base( 's', "Счет", "AccountTransaction" )
		{ }
		/// <summary>
		/// Each of these ApplyValue methods expects the item to be an IAccountTransaction.
		/// </summary>
		protected override void ApplyValue( string txt, IEconomicItem em )
		{
			// An empty or null cell clears the account. Any other text is wrapped in a new
			// UIParameter.
			if( string.IsNullOrEmpty( txt ) )
				(em as IAccountTransaction).Account = null;
			else
				(em as IAccountTransaction).Account = new UIParameter( txt );
		}
	}
	// Доход
	public class IncomeFormat : DoubleParser
	{
		/// <summary>
		/// Income and outcome both store the parsed value as Amount unchanged; only the Income or
		/// Outcome name in the constructor tells them apart.
		/// </summary>
		public IncomeFormat() : base( 'i', "Доход", "Income" ) { }
		protected override void ApplyValue( double value, IEconomicItem em )
		{
			(em as IAccountTransaction).Amount = value;
		}
		/// <summary>
		/// True when the base TryParse accepts the text. The parsed number itself is discarded.
		/// </summary>
		public bool IsValid( string txt )
		{
			double d;
			return TryParse( txt, out d );
		}
	}
	// Расход
	public class OutcomeFormat : DoubleParser
	{
		public OutcomeFormat() : base( 'o', "Расход", "Outcome" ) { }
		protected override void ApplyValue( double value, IEconomicItem em )
		{
			(em as IAccountTransaction).Amount = value;
		}
		public bool IsValid( string txt )
		{
			double d;
			return TryParse( txt, out d );
		}
	}
	// Доход/Расход
	public class IncomeOutcomeFormat : DoubleParser
	{
		public IncomeOutcomeFormat() : base( 'j', "Доход/Расход", "AccountTransaction" ) { }
		/// <summary>
		/// Stores only the magnitude, so -150.5 and 150.5 both give an Amount of 150.5. The sign
		/// has to be read separately through IsOutcome.
		/// </summary>
		protected override void ApplyValue( double value, IEconomicItem em )
		{
			( em as IAccountTransaction ).Amount = Math.Abs( value );
		}
		/// <summary>
		/// True only for text that parses to a negative number: "-20" gives true, while "20" or
		/// unparsable text gives false.
		/// </summary>
		public bool IsOutcome( string txt )
		{
			double d;
			return ( TryParse( txt, out d ) && (d < 0.0));
		}
	}
	// Дата операции
	public class DateTransactionFormat : DateParser
	{
		public DateTransactionFormat() : base( 'd', "Дата операции", "AccountTransaction" )
		{ }
		protected override void ApplyValue( DateTime value, IEconomicItem em )
		{
			(em as IAccountTransaction).DateTransaction = value;
		}
	}
	// Дата документа
	public class DateDocumentFormat : DateParser
	{
		public DateDocumentFormat() : base( 'f', "Дата документа", "AccountTransaction" )
		{ }
		protected override void ApplyValue( DateTime value, IEconomicItem em )
		{
			(em as IAccountTransaction).DateDocument = value;
		}
	}
	// Категория операции
	public class CategoryFormat : TextParser
	{
		public CategoryFormat() : base( 'b', "Категория операции", "AccountTransaction" )
		{ }
		protected override void ApplyValue( string txt, IEconomicItem em )
		{
			(em as IAccountTransaction).Category = txt;
		}
	}
	// Подкатегория операции
	public class SubCategoryFormat : TextParser
	{
		public SubCategoryFormat() : base( 'm', "Подкатегория операции", "AccountTransaction" )
		{ }
		protected override void ApplyValue( string txt, IEconomicItem em )
		{
			(em as IAccountTransaction).SubCategory = txt;
		}
	}
	// Основание платежа
	public class BasePaymentFormat : TextParser
	{
		public BasePaymentFormat() : base( 'v', "Основание платежа", "AccountTransaction" )
		{ }
		protected override void ApplyValue( string txt, IEconomicItem em )
		{
			(em as IAccountTransaction).BasePayment = txt;
		}
	}

	public class WizardForm : WizardFormBase
	{
        public WizardForm(ImportSettings import_settings): base(import_settings)
        {
        }
        /// <summary>
        /// Creates the step assembly from the wizard's ImportSettings and passes the same settings
        /// to SetHome before handing the assembly back as the wizard.
        /// </summary>
        protected override GALRIRIX.Common.UI.Dialogs.WizardBase CreateImportWizard()
        {
            StepAssembly stepAssembly = new StepAssembly(ImportSettings);
            stepAssembly.SetHome(ImportSettings);
            return stepAssembly;
        }
    }
}
