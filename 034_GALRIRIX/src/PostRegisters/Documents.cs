/*
 * Registers the element classes that build post-register and inventory reports, and runs their
 * generation. Creating the single Documents instance calls Init, which binds every code in
 * PostRegisterForms to an element type in ElementFactory. Generate asks DocumentFactory for a
 * document by id. It passes either a PostRegister context, which is a register plus a time source,
 * or an Inventory context, which is a list of inventories. PostRegisterElement fills
 * register-level attributes and adds one LetterElement per item. InventoryListElement adds one
 * InventoryElement per inventory, and each of those adds sender and enclosure rows. Most values
 * reach attributes through AttributeSetter.
 */
using System;
using System.Collections;
using System.IO;
using System.Xml;
using log4net;
using System.Reflection;
using GALRIRIX.Common;
using GALRIRIX.Common.DataMap;
using GALRIRIX.ReportLib;
using static GALRIRIX.Common.Russian_numeral;
using System.Drawing.Printing;
using GALRIRIX.PostRegisters;
using Reports;


namespace GALRIRIX.PostRegisters
{
	/// <summary>
	/// Фабрика производства документов заявки
	/// </summary>
	public sealed class Documents
	{
		#region Инициализация
		/// <summary>
		/// Экземпляр
		/// </summary>
		public static readonly Documents TheInstance = new Documents();
        
		/// <summary>
		/// Идентификаторы типов отчетов & описание
		/// </summary>
		public enum PostRegisterForms
		{
			/// <summary>
			/// The first attribute argument is the code that Init compares and registers; the
			/// second is the readable description. The numbers skip 3 and jump from 8 to 103, so
			/// code that maps these values cannot assume a contiguous range.
			/// </summary>
			[CodeAndDescriptionAttribute("PostRegister_f1", "реестр 1")]			PostRegister_f1		                = 1,
			[CodeAndDescriptionAttribute("PostRegister_f2", "реестр 2")]			PostRegister_f2		                = 2,
			[CodeAndDescriptionAttribute("PostRegister_f4", "реестр 4")]			PostRegister_f4		                = 4,
			[CodeAndDescriptionAttribute("PostRegister_f5", "реестр по форме IC")]	PostRegister_f5		                = 5,
			[CodeAndDescriptionAttribute("InventoryList", "Опись вложений (формат MS Word)")]	                        InventoryList		= 6,
			[CodeAndDescriptionAttribute("PostRegister_f6", "реестр 5")]			PostRegister_f6		                = 7,
			[CodeAndDescriptionAttribute("PostRegister_f7", "реестр 6")]			PostRegister_f7		                = 8,
			[CodeAndDescriptionAttribute("PostRegister_f3", "реестр по форме Ф.103 (Старый)")]			            PostRegister_f3						= 103,
		}
		
		// Конструктор
		private Documents()
		{
			// Registration happens once, when TheInstance is built; calling the public Init again
			// repeats every Register call.
			Init();
		}

		/// <summary>
		/// Инициализация производителей документов заявки
		/// </summary>
		public void Init()
		{
			// Only the InventoryList code is bound to InventoryListElement; every other form code,
			// f1 through f7, is bound to PostRegisterElement.
			foreach (string FormDocumentName in CodeAndDescriptionAttribute.GetCodes(typeof(PostRegisterForms)))
			{
			    if( FormDocumentName == "InventoryList" )
			        ElementFactory.TheInstance.Register(FormDocumentName, typeof(InventoryListElement));
			    else
				    ElementFactory.TheInstance.Register(FormDocumentName, typeof(PostRegisterElement));
			}
		}
		#endregion
		// Генерация
		public static void Generate(string id, PostRegister context, bool GenerateXML)
		{
			// The element registered under id in Init is the one that builds this document;
			// context travels with it into generation.
			IDocument doc = DocumentFactory.TheInstance.Produce(id, context);
			GenerationController Controller = new GenerationController(doc, false);
			Controller.Generate();
			if (GenerateXML)
			{
				// The XML dump goes to the configured temporary directory and is named after the
				// produced document's Id, not the id argument. For example, an Id of
				// "PostRegister_f1" gives "PostRegister_f1.data.xml", and XmlDocument.Save
				// overwrites an existing file of that name.
				string FileXml = System.IO.Path.Combine(Config.TheInstance.TmpDir, doc.Id + ".data.xml");
				XmlDocument xdDomView = doc.ConvertToXmlDom();
				xdDomView.Save(FileXml);
			}
		}
        // Генерация
        public static void Generate(string id, Inventory context, bool GenerateXML)
        {
            // Same steps as the PostRegister overload; only the context type differs, and it is
            // the type InventoryListElement casts its context to.
            IDocument doc = DocumentFactory.TheInstance.Produce(id, context);
            GenerationController Controller = new GenerationController(doc, false);
            Controller.Generate();
            if (GenerateXML)
            {
                string FileXml = System.IO.Path.Combine(Config.TheInstance.TmpDir, doc.Id + ".data.xml");
                XmlDocument xdDomView = doc.ConvertToXmlDom();
                xdDomView.Save(FileXml);
            }
        }
		/// <summary>
		/// класс - контекст для класса реестров
		/// </summary>
		public class PostRegister
		{
  	        /// <summary>
  	        /// The register whose number, sender and items PostRegisterElement reads.
  	        /// </summary>
  	        public IPostRegister m_Register;

			/// <summary>
			/// Supplies the dispatch dates written by PostRegisterElement; the one-argument
			/// constructor falls back to SimpleTimeProvider.
			/// </summary>
			public ITimeProvider m_TimeProvider;
			public PostRegister(IPostRegister register, ITimeProvider time_provider)
			{
				m_Register = register;
				m_TimeProvider = time_provider;
			}
			public PostRegister(IPostRegister register)
			{
				m_Register = register;
				m_TimeProvider = new SimpleTimeProvider();
			}
		}
        public class Inventory
        {
            /// <summary>
            /// A snapshot taken in the constructor: later changes to the source sequence are not
            /// seen, though the items themselves are the same objects.
            /// </summary>
            public ArrayList m_Inventory = new ArrayList();

            public Inventory(IEnumerable inventory)
            {
                // A null argument throws here, since foreach cannot enumerate null.
                foreach (object item in inventory)
                {
                    m_Inventory.Add(item);
                }
            }

        }
	}
}
namespace Reports
{
    using Attribute = GALRIRIX.ReportLib.Attribute;

    /// <summary>
    /// Named fill-in strings (underscore runs, a year stub, a dash) and a non-breaking space
    /// character; the private constructor keeps the class from being instantiated, so it only holds
    /// constants.
    /// </summary>
    internal sealed class Placeholders
    {
        /// <summary>
        /// U+00A0, a space that text layout does not break a line at.
        /// </summary>
        public const char NonBreakingSpace = '\u00A0';
        public const string Empty = "";
        public const string QuotedDateLine = @"""__"" _____ 20__ г.";     // эрзац дата длинная
        public const string YearLine = @"20__ г.";

        public const string CityDateLine = "г. ______";  // эрзац дата короткая
        public const string Dash = "-";

        public const string ShortBlank = "__";
        public const string Blank4 = "____";
        public const string Blank6 = "______"; // Эрзац. Индекс   
        public const string Blank8 = "________";
        public const string Blank12 = "____________"; // Эрзац. Адрес отправителя   
        public const string Blank16 = "________________";
        public const string Blank24 = "________________________"; // Эрзац. ФИО отправителя

        private Placeholders()
        {
        }
    }

    /// <summary>
    /// Funnels values into attributes through IAttribute.Eval, which takes strings; the int
    /// overload converts with ToString first.
    /// </summary>
    internal sealed class AttributeSetter
    {
        public static void SetValue(IAttribute attr, string value)
        {
            attr.Eval(value);
        }

        public static void SetValue(IAttribute attr, int value)
        {
            attr.Eval(value.ToString());
        }
    }

    /// <summary>
    /// One row per register item, built from whatever object the register's Items list holds; which
    /// attributes receive values depends on the interfaces that object implements.
    /// </summary>
    class LetterElement : Element
    {
        [ElementAttribute("Number", "____________")] public Attribute NumberAttribute;
        [ElementAttribute("NameTo", "____________")] public Attribute NameToAttribute;
        [ElementAttribute("ToAddress", "____________")] public Attribute ToAddressAttribute;
        [ElementAttribute("ToZipCode", "")] public Attribute ToZipCodeAttribute;
        [ElementAttribute("Copies", "")] public Attribute CopiesAttribute;
        [ElementAttribute("DateInArchive", "")] public Attribute DateInArchiveAttribute;
        [ElementAttribute("DateReceiveFromPerformer", "")] public Attribute DateReceiveFromPerformerAttribute;
        [ElementAttribute("DateTransferToPerformer", "")] public Attribute DateTransferToPerformerAttribute;
        [ElementAttribute("Location", "")] public Attribute LocationAttribute;
        [ElementAttribute("NameDocument", "")] public Attribute NameDocumentAttribute;
        [ElementAttribute("NumberExecuted", "")] public Attribute NumberExecutedAttribute;
        [ElementAttribute("NumberInbound", "")] public Attribute NumberInboundAttribute;
        [ElementAttribute("Pages", "")] public Attribute PagesAttribute;
        [ElementAttribute("Performer", "")] public Attribute PerformerAttribute;       
        [ElementAttribute("Resolution", "")] public Attribute ResolutionAttribute;
        [ElementAttribute("TypeDocument", "")] public Attribute TypeDocumentAttribute;


        /// <summary>
        /// Kept as object because an item may be an IPostRegisterItem or an IInBoundRegisterItem.
        /// </summary>
        private object m_Let;

        public LetterElement(object let) : base("Letter", ElementKind.DimensionLess, "Письмо")
        {
            m_Let = let;
        }

        protected override void _Eval(object context)
        {
            // The IPostRegisterItem check runs first, so an object implementing both interfaces
            // fills only Number and the recipient fields. An object implementing neither interface
            // leaves every attribute unset.
            if (typeof (IPostRegisterItem).IsAssignableFrom(m_Let.GetType()))
            {
                IPostRegisterItem let_IPostRegisterItem = m_Let as IPostRegisterItem;

                AttributeSetter.SetValue(NumberAttribute, let_IPostRegisterItem.Number);
                AttributeSetter.SetValue(NameToAttribute, let_IPostRegisterItem.To.Name);
                AttributeSetter.SetValue(ToAddressAttribute, let_IPostRegisterItem.To.AddressLine);
                AttributeSetter.SetValue(ToZipCodeAttribute, let_IPostRegisterItem.To.ZipCode);

            }
            else if (typeof (IInBoundRegisterItem).IsAssignableFrom(m_Let.GetType()))
            {
                IInBoundRegisterItem itr = m_Let as IInBoundRegisterItem;

                // Before any value is read, each property that currently returns null is
                // overwritten with an empty string through reflection, so the item passed in is
                // changed in place.
                PropertyInfo[] prop = itr.GetType().GetProperties();
                foreach (PropertyInfo info in prop)
                {
                    if (info.GetValue(itr, null) == null) info.SetValue(itr, String.Empty, null);
                }

                AttributeSetter.SetValue(CopiesAttribute, itr.Copies);
                AttributeSetter.SetValue(DateInArchiveAttribute, itr.DateInArchive);
                AttributeSetter.SetValue(DateReceiveFromPerformerAttribute, itr.DateReceiveFromPerformer);
                AttributeSetter.SetValue(DateTransferToPerformerAttribute, itr.DateTransferToPerformer);
                AttributeSetter.SetValue(LocationAttribute, itr.Location);
                AttributeSetter.SetValue(NameDocumentAttribute, itr.NameDocument);
                AttributeSetter.SetValue(NumberExecutedAttribute, itr.NumberExecuted);
                AttributeSetter.SetValue(NumberInboundAttribute, itr.NumberInbound);
                AttributeSetter.SetValue(PagesAttribute, itr.Pages);
                AttributeSetter.SetValue(PerformerAttribute, itr.Performer);
                AttributeSetter.SetValue(ResolutionAttribute, itr.Resolution);
                AttributeSetter.SetValue(TypeDocumentAttribute, itr.TypeDocument);
            }
        }
    }

    /// <summary>
    /// Fills the register header (number, sender, zip code, letter count, dispatch dates) from a
    /// Documents.PostRegister context, then adds a LetterElement child for each item.
    /// </summary>
    class PostRegisterElement : Element
    {
        [ElementAttribute("stDateDispatched", @"""__"" _____ 20__ г.")] public Attribute DispatchDateAttribute;
        [ElementAttribute("stDateDispatchedLong", @"""__"" _____ 20__ г.")] public Attribute LongDispatchDateAttribute;
        [ElementAttribute("NumberRegister", "____________")] public Attribute NumberRegisterAttribute;
        [ElementAttribute("FromAddress", "____________")] public Attribute FromAddressAttribute;
        [ElementAttribute("FromName", "____________")] public Attribute FromNameAttribute;
        [ElementAttribute("LetterCount", "____________")] public Attribute LetterCountAttribute;
        [ElementAttribute("LetterCountString", "")] public Attribute LetterCountStringAttribute;
        [ElementAttribute("ZipCode", "______")] public Attribute ZipCodeAttribute;
        [ElementAttribute("SendingsString", "______")] public Attribute SendingsStringAttribute;

        /// <summary>
        /// Word forms indexed by count minus one, covering counts 1 to 20.
        /// </summary>
        string[] numeralName = new string[]{
                "одно"
            ,"два"
            ,"три"
            ,"четыре"
            ,"пять"
            ,"шесть"
            ,"семь"
            ,"восемь"
            ,"девять"
            ,"десять"
            ,"одинадцать"
            ,"двенадцать"
            ,"тринадцать"
            ,"четырнадцать"
            ,"пятнадцать"
            ,"шестнадцать"
            ,"семнадцать"
            ,"восемнадцать"
            ,"девятнадцать"
            ,"двадцать"
        };

        /// <summary>
        /// The base element name is always "PostRegister_f1", whichever form code this class was
        /// registered under.
        /// </summary>
        public PostRegisterElement() : base("PostRegister_f1", ElementKind.Dimensional, "Проверка работы")
        {
        }

        protected override void _Eval(object context)
        {
            // With a null context nothing is filled and no letter rows are added.
            if (context != null)
            {
                GALRIRIX.PostRegisters.Documents.PostRegister post_context = (GALRIRIX.PostRegisters.Documents.PostRegister) context;
                IPostRegister Register = post_context.m_Register;
                IList items = Register.Items;

                AttributeSetter.SetValue(NumberRegisterAttribute, Register.Number);
                AttributeSetter.SetValue(FromAddressAttribute, Register.From.AddressLine);
                AttributeSetter.SetValue(FromNameAttribute, Register.From.Name);
                AttributeSetter.SetValue(ZipCodeAttribute, Register.From.ZipCode);
                // The count is converted here, so the string overload of SetValue is used.
                AttributeSetter.SetValue(LetterCountAttribute, items.Count.ToString());
                // Only counts 1 to 20 get a word form. For example, 3 items give numeralName[2],
                // so the attribute becomes "(три)". With 0 items or more than 20, this attribute
                // is not set in this call.
                if (items.Count < 21 && items.Count > 0)
                    AttributeSetter.SetValue(LetterCountStringAttribute, "(" + numeralName[items.Count - 1] + ")");
                // sendings.numeral comes from the statically imported Russian_numeral and receives
                // the raw count, including 0.
                AttributeSetter.SetValue(SendingsStringAttribute, sendings.numeral(items.Count));
                // Both dates come from the context's time provider and use the current culture's
                // short and long date patterns.
                AttributeSetter.SetValue(DispatchDateAttribute, post_context.m_TimeProvider.Now.ToShortDateString());
                AttributeSetter.SetValue(LongDispatchDateAttribute, post_context.m_TimeProvider.Now.ToLongDateString());

                // Letter rows are appended in the order of Items.
                foreach (object let in items)
                {
                    AppendChild(new LetterElement(let));
                }
            }

        }
    }

	/// <summary>
	/// Holds one sender name from an inventory's SenderList and writes it as SenderName when
	/// evaluated.
	/// </summary>
	class SenderElement : Element
	{
		[ElementAttribute("SenderName", "")] public Attribute SenderNameAttribute;
		string _fromname;
		public SenderElement(string fromname) : base("Sender", ElementKind.DimensionLess, "Отправитель")
		{
			_fromname = fromname;
		}

		protected override void _Eval(object context)
		{
			AttributeSetter.SetValue(SenderNameAttribute, _fromname);
		}
	}

	/// <summary>
	/// One enclosure row of an inventory, rendered from an IInventoryItem; -1 values are shown as
	/// blanks.
	/// </summary>
	class EnclosureElement : Element
	{
		[ElementAttribute("Number", "")] public Attribute ItemNumberAttribute;
		[ElementAttribute("Subject", "")] public Attribute SubjectAttribute;
		[ElementAttribute("Count", "")] public Attribute CountAttribute;
		[ElementAttribute("DeclaredValue", "")] public Attribute DeclaredValueAttribute;

		IInventoryItem _IInventoryItem;
		public EnclosureElement(IInventoryItem enc) : base("Enclosure", ElementKind.DimensionLess, "Предмет вложения")
		{
			_IInventoryItem = enc;
		}

		protected override void _Eval(object context)
		{
			// A non-empty number gets a trailing dot, so "3" becomes "3."; an empty number stays
			// empty.
			AttributeSetter.SetValue(ItemNumberAttribute, _IInventoryItem.Number == "" ? "" : _IInventoryItem.Number + ".");
			AttributeSetter.SetValue(SubjectAttribute, _IInventoryItem.Subject);
			// -1 marks an unset count or value, as in InventoryItem's defaults and the padding
			// rows below, and is shown as an empty cell; 0 is still printed.
			AttributeSetter.SetValue(CountAttribute, _IInventoryItem.Count == -1 ? "" : _IInventoryItem.Count.ToString());
			AttributeSetter.SetValue(DeclaredValueAttribute, _IInventoryItem.DeclaredValue == -1 ? "" : _IInventoryItem.DeclaredValue.ToString());
		}
	}

	class InventoryElement : Element
	{
        [ElementAttribute("NameContainer", "")] public Attribute NameContainerAttribute;
        [ElementAttribute("ToAddress", "")] public Attribute ToAddressAttribute;
        [ElementAttribute("ToName", "")] public Attribute ToNameAttribute;
        [ElementAttribute("ItemCount", "")] public Attribute ItemCountAttribute;
        [ElementAttribute("ItemDeclValue", "")] public Attribute ItemDeclValueAttribute;
		IInventory m_Inventory;
		/// <summary>
		/// The inventory shown is fixed at construction; _Eval reads nothing from its context
		/// except the null check.
		/// </summary>
		public InventoryElement(IInventory Inv) : base("inventory", ElementKind.Dimensional, "Опись")
		{
			m_Inventory = Inv;
		}
		protected override void _Eval(object context)
		{
			if (context != null)
			{
				IList _Items = m_Inventory.Items;
				IList _SenderList = m_Inventory.SenderList;
                NameContainerAttribute.Eval(m_Inventory.NameContainer);
				ToAddressAttribute.Eval(m_Inventory.ToAddress);
				ToNameAttribute.Eval(m_Inventory.ToName);

				// Sender rows are appended before enclosure rows, and each SenderList entry must
				// be a string or the loop's cast throws.
				foreach (string item in _SenderList)
				{
					AppendChild(new SenderElement(item));
				}

				int _ItemCount = 0;
				float _ItemDeclValue = 0;

				// Totals are summed in the same pass that appends each enclosure row.
				foreach (IInventoryItem item in _Items)
				{
					_ItemCount += item.Count;
					_ItemDeclValue += item.DeclaredValue;
					AppendChild(new EnclosureElement(item));
				}
				// Pads the list to nine rows with blank items. With 4 real items, i runs from 5 to
				// 9 and adds five blanks; with nine or more real items, none are added.
				for (int i = _Items.Count + 1; i <= 9; i++)
				{
					IInventoryItem item = new GALRIRIX.PostRegisters.Mock.InventoryItem();
					// Setting -1 makes EnclosureElement render these rows as empty cells; the
					// item's Number and Subject already default to empty strings.
					item.Count = -1;
					item.DeclaredValue = -1;
					AppendChild(new EnclosureElement(item));
				}

				// When the summed count is 0, both totals are blank, whatever the value sum. For
				// example, counts 2 and 3 with values 100 and 50.5 give "5" and "150.5", formatted
				// by the current culture.
				ItemCountAttribute.Eval(_ItemCount == 0 ? "" : _ItemCount.ToString());
				ItemDeclValueAttribute.Eval(_ItemCount == 0 ? "" : _ItemDeclValue.ToString());
			}
		}
	}

	/// <summary>
	/// Top of the inventory report: adds one InventoryElement per inventory in a
	/// Documents.Inventory context and sets no attributes of its own.
	/// </summary>
	class InventoryListElement : Element
	{
		public InventoryListElement() : base("inventorylist", ElementKind.DimensionLess, "Список описей")
		{
		}

		protected override void _Eval(object context)
		{
		    if (context != null)
		    {
		        // The context must be the Documents.Inventory built by the matching Generate
		        // overload, and each entry must implement IInventory, or a cast throws.
		        GALRIRIX.PostRegisters.Documents.Inventory inventoryes = (GALRIRIX.PostRegisters.Documents.Inventory)context;
		        foreach (IInventory mInventory in inventoryes.m_Inventory)
		        {
					AppendChild(new InventoryElement(mInventory));   
		        }
		    }
		}
	}
}
