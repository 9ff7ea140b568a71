/*
 * Plain in-memory bank types for the mock subject model. BankInfo holds three strings. BankAccount
 * points back to the subject it was created for and can remove itself from that subject. Bank is a
 * LegalPerson that also carries a BankInfo. FilterByName is the name-prefix filter that Mock
 * Home.SearchBanks uses to narrow the bank list.
 */
using System;
using GALRIRIX.Economic.Import;
using GALRIRIX.BLL;

using GALRIRIX.Common;
using GALRIRIX.Common.Lists;


namespace GALRIRIX.Economic.Subjects.Mock
{
  public class BankInfo : IBankInfo
  {
    private string _BIK;
    private string _KS;
    private string _RKC;

    #region / Реализация IBankInfo /
    public string BIK
    {
      get{ return _BIK; }
      set{  _BIK=value; }  
    }
    
    public string KS
    {
      get{ return _KS; }
      set{  _KS=value; }  
    }
    
    public string RKC
    {
      get{ return _RKC; }
      set{  _RKC=value; }  
    }
    #endregion

    #region / Реализация Object /
    public BankInfo() : base()
    {
    }
    #endregion
  
  }

  public class BankAccount : IBankAccount
  {
    public BankAccount(ISubject em) 
    {
      _Subject = em;
    }
    internal ISubject _Subject;
    private IBank _Bank;
    private string _Note;
    private string _RS;

    public ISubject Subject
    {
      get{ return _Subject; }
    }

    public void Delete()
    {
      // Removal only happens when the owner is the concrete Subject class; for any other ISubject,
      // or a null owner, Delete does nothing.
      Subject s = _Subject as Subject;
      if (s != null)
      {
        s.BankAccounts.Remove(this);
        // Both sides are cast to object so the check compares references and ignores any
        // overloaded equality operator; the subject's default account is cleared only if it is
        // this very account.
        if ((object)s.DefaultBankAccount == (object)this) s.DefaultBankAccount=null;
      }
    }

    public IBank Bank
    {
      get{ return _Bank; }
      set{  _Bank=value; }  
    }

    public string Note
    {
      get{ return _Note; }
      set{  _Note=value; }  
    }


    #region / Реализация IBankAccount /
    public string RS
    {
      get{ return _RS; }
      set{  _RS=value; }  
    }    
    #endregion
  }


  public class Bank : LegalPerson, IBank
  {
    private BankInfo _BankInfo;

    #region / Реализация IBank /
    public IBankInfo BankInfo
    {
      get
      {
        // BankInfo is created on first read and the same instance is returned afterwards, so
        // callers can set its fields through the getter.
        if (_BankInfo == null) _BankInfo = new BankInfo();
        return _BankInfo;
      }
    }
    #endregion

    #region / Реализация Object /
    public Bank() : base()
    {
    }

    public Bank(string aName, string aShortName):base(aName, aShortName)
    {
    }
    #endregion
  }

  public class FilterByName : IObjectFilter
  {
    private string pattern;

    public FilterByName(string txt)
    {
      // The pattern is upper-cased once here; a null txt throws at this point.
      this.pattern = txt.ToUpper();
    }

    #region IObjectFilter members

    public bool IsOkFor(object o)
    {
      // Every object passed in must be an ISubject, otherwise the cast throws. The match is a
      // case-insensitive prefix test, e.g. pattern "сбер" matches the list name "Сбербанк".
      ISubject s = (ISubject)o;
      return SubjectUtil.NameForList(s).ToUpper().StartsWith(pattern);
    }

    #endregion
  }
}
