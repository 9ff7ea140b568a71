/*
 * In-memory IHome that keeps every added natural person, legal person and bank in one untyped
 * list, plus a separate list of contact types. Transactions it hands out do nothing on rollback
 * and call the overridable OnCommit on commit, while additions take effect immediately whatever
 * transaction is passed. Duplicate search compares list names, and the bank view and bank search
 * are built by filtering the shared item list by type and then by name prefix. Smart Home uses a
 * fresh instance of this class as its buffer.
 */
using System;
using System.Collections;

using GALRIRIX.Common;

using GALRIRIX.BLL;
using GALRIRIX.Common.Lists;

using GALRIRIX.Economic.Import;
using System.Collections.Generic;


namespace GALRIRIX.Economic.Subjects.Mock
{
  public class Home : IHome
  {
    #region IHome members

    public virtual ITimeProvider TimeProvider
    {
      get
      {
        // A new provider object is created on every read.
        return new SimpleTimeProvider();
      }
    }

    public virtual ICustomField AddCustomField(ISubject em, string name, string value)
    {
      return null;
    }

    public virtual void OnCommit()
    {
    }

    #region IHome members

    public IList AddedItems { get { return this._AddedItems; } }

    private IList _AddedItems = new ArrayList();

    public void PreviewRow(PreviewRowBase row)
    {
    }

    #endregion

    /// <summary>
    /// Здесь реализуются плюшки, типа обработки 
    /// поля цены, отношения к категории пользователя, к сегменту
    /// и прочее и прочее.
    /// </summary>
    public virtual void ChangeFields(IEconomicItem item)
    {
      return;
    }

    #region IHome members

    public IList CustomFields  { get { return _CustomFields; } }

    private IList _CustomFields = new ArrayList();

    public virtual ICustomField AddCustomField(GALRIRIX.Economic.Import.IEconomicItem em, string name, string value)
    {
      return null;
    }

    #endregion


    #endregion

    #region / Управление коллекцией контрагентов /

    public IList EconomicItems { get{ return _Items; } }

    public INaturalPerson AddNaturalPerson(ITransaction t)
    {
      // The transaction argument is ignored; the person is in EconomicItems as soon as this
      // returns, and a later rollback does not remove it.
      NaturalPerson s = new NaturalPerson();
      _Items.Add(s);      
      return s;
    }

    public ILegalPerson AddLegalPerson(ITransaction t)
    {
      LegalPerson s = new LegalPerson();
      _Items.Add(s);      
      return s;
    }

    #endregion

    #region \ IHome members \
    public ITransaction StartTransaction()
    {
      return new Transaction(this);
    }
    #endregion
    /// <summary>
    /// Ищет среди контрагентов первого, чье наименование для списка
    /// совпадает с наименованием переданного контрагента.
    /// </summary>
    public static ISubject FindDuplicate(IHome home, ISubject em)
    {
      // Returns the first item whose list name equals em's, in list order. If em is itself already
      // in the list, it can be returned as its own duplicate; with no match the result is null.
      string em_name=SubjectUtil.NameForList(em);
      // The home must also be an IHomeBase, or the cast throws.
      foreach(ISubject item in ((GALRIRIX.Economic.Import.IHomeBase)home).EconomicItems)
      {
        string item_name = SubjectUtil.NameForList(item);
        if (item_name == em_name) 
          return item;
      }

      return null;
    }

    public GALRIRIX.Economic.Import.IEconomicItem FindDuplicate(GALRIRIX.Economic.Import.IEconomicItem em)
    {
      // The argument is cast with as, so a non-ISubject item reaches the static search as null.
      return (Home.FindDuplicate(this, em as GALRIRIX.Economic.Subjects.ISubject));
    }

    public bool UseInitialForDuplicates
    {
      get{ return _UseInitialForDuplicates; }
      set{  _UseInitialForDuplicates=value; }  
    }

    private bool _UseInitialForDuplicates = false;

    public string BlockerForDuplicates
    {
      get{ return _BlockerForDuplicates; }
      set{  _BlockerForDuplicates=value; }  
    }

    private string _BlockerForDuplicates = null;


    #region / Ссылка на коллекцию Items /
    private ArrayList _Items = new ArrayList();
    /// <summary>
    /// Empties the items list that holds persons and banks alike; the contact type list is left
    /// untouched.
    /// </summary>
    public void Clear()
    {
      _Items.Clear();
    }
    #endregion

    #region / Управление коллекцией банков /
    private IList _Banks = null;
    
    public IBank AddBank(ITransaction t)
    {
      Bank s = new Bank();
      // Banks go into the same list as persons, so they also show up in EconomicItems and are
      // reached by FindDuplicate.
      _Items.Add(s);
      return s;
    }
    
    public IList Banks
    {
      get 
      {
        // The filtered bank view is built on first read and then cached; it is built over _Items
        // and a type filter for IBank.
        if (_Banks == null)
        {
          // Применим фильтр
          IObjectFilter _Filter = new TypeFilter(typeof(IBank));
          IEnumerable LE = new FilteredEnumerable(_Items, _Filter);
          _Banks = new ListOverEnumerable(LE);
        }
        return _Banks; 
      }
    }

    public IList SearchBanks(string txt, int PortionSize, int Position, ref int Count)
    {
      #region / Наложим фильтр выборки /
      IObjectFilter NameFilter = new FilterByName(txt);
      IEnumerable Filtered = new FilteredEnumerable(this.Banks, NameFilter);
      // Count is set to the number of banks matching the prefix before paging, so callers learn
      // the full number of matches even when only one page is returned.
      Count = new ListOverEnumerable(Filtered).Count;
      #endregion

      // Применим унифицированный механизм каталогизации и фильтрации списка
      IEnumerable EPage = new PagedEnumerable(Filtered, Position, PortionSize);  
      // The page is taken from the filtered banks using Position and PortionSize.
      return new ListOverEnumerable(EPage);
    }

    #endregion

    #region / Управление типами контактов /

    private ArrayList _ContactTypes = new ArrayList();
    
    public IContactType AddContactType( ITransaction t )
    {
      ContactType ct = new ContactType();
      _ContactTypes.Add(ct);
      return ct;
    }
    

    public IList ContactTypes
    {
      get{  return _ContactTypes; }
    }

    #endregion

    #region / Транзакция /
    private class Transaction : ITransaction
    {
      private Home home;

      public Transaction(Home home)
      {
        this.home = home;
      }

      public void Commit()
      {
        // Commit only forwards to the overridable OnCommit, which is empty in this class.
        home.OnCommit();
      }

      public void Rollback()
      {
      }

      public IEnumerable Warnings
      {
        get { return null; }
      }

      public ITransaction StartTransaction()
      {
        // A nested transaction is just another transaction bound to the same home.
        return new Transaction(home);
      }
    }
    #endregion
  }
}
