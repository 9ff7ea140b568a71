/*
 * Parsers for legal-person name fields share one base class. The base class's ParseToItem checks
 * the item's Type and passes only legal persons to the subclass's ParseToLegalPerson. Subclasses
 * supply the Id, the label and the field they write, and each one ignores empty text. The base
 * class also fixes the category at "LegalPerson" and exposes Info as a copy of Name.
 */
using System;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Import
{
    /// <summary>
    /// Template base: ParseToItem does the type filtering and cast once, so subclasses never see a
    /// non-legal item.
    /// </summary>
    public abstract class CellParserToLegalPerson : ICellParser 
    {              
        #region ICellParser Members

        public abstract char Id
        {
            get;
        }

        public abstract string Name
        {
            get;
            set;
        }

        public string Type
        {
            get
            {
                return "LegalPerson";
            }
        }

        public string Info
        {
            get
            {
                // Info carries no data of its own; it returns whatever the subclass's Name
                // returns.
                return this.Name;
            }
        }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            // IsAssignableFrom accepts ILegalPerson and every type that implements it; other items
            // are left untouched without any exception.
            if (typeof(ILegalPerson).IsAssignableFrom(em.Type))
            {
                ILegalPerson lp = (ILegalPerson)em;
                ParseToLegalPerson(txt, lp);
            }
        }
        #endregion

        /// <summary>
        /// Hook that receives only items already confirmed as ILegalPerson, together with the raw
        /// cell text.
        /// </summary>
        public abstract void ParseToLegalPerson(string txt, ILegalPerson lp);
    }

    public class NameFormat : CellParserToLegalPerson 
    {
        public static ICellParser Instance = new NameFormat();
        
        public override char Id
        {
            get { return 't'; }
        }

        public override string Name
        {
            get
            {
                return "Наименование";
            }
            set
            {;}
        }
        
        public override void ParseToLegalPerson(string txt, ILegalPerson lp)
        {
            // Blank cells keep the current full name instead of clearing it.
            if (txt != "")
            {
                lp.Name = txt;
            }
        }
    }

    public class ShortNameFormat : CellParserToLegalPerson
    {
        public static ICellParser Instance = new ShortNameFormat();

        public override char Id
        {
            get { return 's'; }
        }

        public override string Name
        {
            get
            {
                return "Сокр. наименование";
            }
            set
            {;}
        }

        public override void ParseToLegalPerson(string txt, ILegalPerson lp)
        {
            // Same empty-cell rule as the full name: ShortName changes only when the cell has
            // text.
            if (txt != "")
            {
                lp.ShortName = txt;
            }
        }
    }

    public class NameToFormat : CellParserToLegalPerson 
    {
        public static ICellParser Instance = new NameToFormat();

        public override char Id
        {
            get { return 'N'; }
        }

        public override string Name
        {
            get
            {
                return "Кому (адресат юр. лица)";
            }
            set
            {;}
        }

        public override void ParseToLegalPerson(string txt, ILegalPerson lp)
        {
            // NameTo is overwritten only by non-empty text.
            if (txt != "")
            {
                lp.NameTo = txt;
            }
        }
    }
}
