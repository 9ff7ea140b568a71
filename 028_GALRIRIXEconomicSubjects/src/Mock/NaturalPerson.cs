/*
 * Mock person records used as in-memory subjects and as buffered import items. NaturalPerson and
 * LegalPerson keep their fields in plain backing fields and carry their own custom field lists.
 * Chief info is created lazily on first read, and so is the passport of a natural person. Each
 * class overrides Type to return its own concrete type, which the Smart transaction checks when it
 * decides whether an item is a legal or a natural person.
 */
using System;
using System.Collections;
using GALRIRIX.Economic.Import;
using GALRIRIX.BLL;

namespace GALRIRIX.Economic.Subjects.Mock
{
  public class NaturalPerson:Subject, INaturalPerson, ICustomFields, IAdditionalDataNaturalPerson, IBorn, IEmployee, IPerformer, IRussianTaxInfoNaturalPerson
  {
    private NaturalPersonPassport _Passport;
    private IChiefInfo _Chief;
    private string _FirstName;
    private string _MiddleName;
    private string _LastName;
    private string _INN;
    private string _OKFS;
    private string _OKOPF;
    private string _OKPO;
    private string _OKVED;
    private string _OGRNIP;
    private string _Position;
    private string _Organization;
    private string _BirthPlace;
    private bool _IsPerformer;

    #region / Реализация INaturalPerson /

    public string FirstName
    {
      get{ return _FirstName; }  
      set{ _FirstName=value; }  
    }

    public string MiddleName
    {
      get{ return _MiddleName; }
      set{ _MiddleName=value; }  
    }

    public string LastName
    {
      get{ return _LastName; }
      set{ _LastName=value; }  
    }

    public DateTime? BirthDate    
    {
      get{ return _BirthDate; }
      set{  _BirthDate=value; }  
    }
    
 
    public string INN
    {
      get{ return _INN; }
      set{  _INN=value; }  
    }
    
    public string OKFS
    {
      get{ return _OKFS; }
      set{  _OKFS=value; }  
    }
    
    public string OKOPF
    {
      get{ return _OKOPF; }
      set{  _OKOPF=value; }  
    }
    
    public string OKPO
    {
      get{ return _OKPO; }
      set{  _OKPO=value; }  
    }
    
    public string OKVED
    {
      get{ return _OKVED; }
      set{  _OKVED=value; }  
    }

    public string OGRNIP
    {
      get{ return _OGRNIP; }
      set{  _OGRNIP=value; }  
    }

    public string Position
    {
      get{ return _Position; }
      set{  _Position=value; }  
    }

    public string Organization
    {
      get{ return _Organization; }
      set{  _Organization=value; }  
    }

    public string BirthPlace
    {
      get{ return _BirthPlace; }
      set{  _BirthPlace=value; }  
    }


    public bool IsPerformer
    {
      get{ return _IsPerformer; }
      set{  _IsPerformer=value; }  
    }

    /// <summary>
    /// Паспорт этого конкретного человека.
    /// </summary>
    public INaturalPersonPassportInfo Passport
    {
      get
      {
        // Created on first read and reused after that, so passport fields can be filled through
        // this getter.
        if (_Passport == null) _Passport = new NaturalPersonPassport();
        return _Passport;
      }
    }

    public IChiefInfo Chief
    {
      get
      {
        // Lazily created like the passport; callers fill the chief's fields through the returned
        // object.
        if (_Chief == null) _Chief = new ChiefInfo();
        return _Chief;
      }
    }

    /// <summary>
    /// Returns the concrete class rather than the interface; code that sorts items by type tests
    /// this value with IsAssignableFrom.
    /// </summary>
    public override Type Type { get{ return typeof(NaturalPerson); }}

    #endregion

    #region / Реализация NaturalPerson /
    private IList _CustomFields = new System.Collections.ArrayList();
    /// <summary>
    /// The default is DateTime.MinValue rather than null, so a person whose birth date was never
    /// set reports MinValue, and HasValue is true.
    /// </summary>
    private DateTime? _BirthDate = DateTime.MinValue;  

    public IList CustomFields
    {
      get{ return _CustomFields; }
    }
    #endregion

    #region / Реализация Object /
    public NaturalPerson() : base()
    {
    }

    /// <summary>
    /// Unlike the parameterless constructor, this one does not call base() explicitly; the base
    /// parameterless constructor still runs first.
    /// </summary>
    public NaturalPerson( string aFirstName, string aMiddleName, string aLastName ) 
    {
      FirstName = aFirstName;
      MiddleName = aMiddleName;
      LastName = aLastName;
    }
    #endregion
  }

  /// <summary>
  /// Head of an organisation or of a person: the name parts come from NaturalPersonName, with
  /// position and the document the authority is based on added here.
  /// </summary>
  public class ChiefInfo : NaturalPersonName, IChiefInfo
  {
    private string _DocumentBase;
    private string _Position;

    #region / Реализация IChiefInfo /
    public string DocumentBase
    {
      get{ return _DocumentBase; }
      set{  _DocumentBase=value; }  
    }
    
    public string Position
    {
      get{ return _Position; }
      set{  _Position=value; }  
    }      
    #endregion

    #region / Реализация Object /
    public ChiefInfo() : base()
    {
    }
    #endregion
  
  }

  public class LegalPerson:Subject, ILegalPerson, ICustomFields, IAdditionalDataLegalPerson
  {
    private ChiefInfo _Chief;
    private string _INN;
    private string _OKFS;
    private string _OKOPF;
    private string _OKPO;
    private string _OKVED;
    private string _KPP;
    private string _OGRN;
    private string _Name;
    private string _ShortName;
    private string _NameTo;

    #region / Реализация ILegalPerson /
    
    public string INN
    {
      get{ return _INN; }
      set{  _INN=value; }  
    }
    
    public string OKFS
    {
      get{ return _OKFS; }
      set{  _OKFS=value; }  
    }
    
    public string OKOPF
    {
      get{ return _OKOPF; }
      set{  _OKOPF=value; }  
    }
    
    public string OKPO
    {
      get{ return _OKPO; }
      set{  _OKPO=value; }  
    }
    
    public string OKVED
    {
      get{ return _OKVED; }
      set{  _OKVED=value; }  
    }

    public string KPP
    {
      get{ return _KPP; }
      set{  _KPP=value; }  
    }

    public string OGRN
    {
      get{ return _OGRN; }
      set{  _OGRN=value; }  
    }

    public IChiefInfo Chief
    {
      get
      {
        // Created on first read, like NaturalPerson.Chief.
        if (_Chief == null) _Chief = new ChiefInfo();
        return _Chief;
      }
    }

    public string Name
    {
      get{ return _Name; }
      set{  _Name=value; }  
    }

    public string ShortName
    {
      get{ return _ShortName; }
      set{  _ShortName=value; }  
    }

    public string NameTo
    {
      get{ return _NameTo; }
      set{  _NameTo=value; }  
    }
    
    public IList CustomFields
    {
      get{ return _CustomFields; }
    }
    #endregion

    #region / Реализация Object /
    public LegalPerson() : base()
    {
    }

    /// <summary>
    /// Sets only the two names; every other field stays null until assigned.
    /// </summary>
    public LegalPerson( string aName, string aShortName) 
    {
      Name = aName;
      ShortName = aShortName;
    }
    #endregion

    /// <summary>
    /// Bank does not override this, so a Bank also reports typeof(LegalPerson) and is routed as a
    /// legal person.
    /// </summary>
    public override Type Type { get{ return typeof(LegalPerson); }}

    private System.Collections.IList _CustomFields = new System.Collections.ArrayList();
  }
}
