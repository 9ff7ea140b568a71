/*
 * Keeps counterparty data in plain fields and lists, with no persistence behind them. Subject
 * inherits its three addresses from FullDefAddressed and adds scalar properties, bank accounts,
 * contacts and numbering settings. The lists and settings objects are created with the instance
 * and handed out by reference, so callers change them in place. Address, NaturalPersonName and
 * NaturalPersonPassport only hold property values.
 */
using System;
using System.Collections;
using GALRIRIX.BLL;


namespace GALRIRIX.Economic.Subjects.Mock
{
  /// <summary>
  /// Base of the mock counterparties: note, e-mail, phone, the three addresses with their default
  /// and notify types, bank accounts, contacts and numbering settings, all kept in memory.
  /// </summary>
  public abstract class Subject : FullDefAddressed, ISubject, IPhoned, ISenderable, IBlocked, IBankAccounted, IContacted, IFullNumberingSettings, IEditable
  {
    private string _Note;
    private string _Email;
    private string _Phone;
    private bool _IsSender;
    private string _Blocker;
    /// <summary>
    /// These lists are never replaced: BankAccounts, ContactInfos and IContacted.Contacts return
    /// these same instances, so anything added through the Add methods or directly to the list
    /// shows up in all of them.
    /// </summary>
    private IList _BankAccounts = new ArrayList();
    private IList _ContactInfos = new ArrayList();
    private FullNumberingSettings _NumberingSettings = new FullNumberingSettings();

    /// <summary>
    /// Each derived class reports its counterparty type here. StandardFieldSpecifiers.Get and
    /// LabeledNameControl.DataLoad choose their company or person handling from this value.
    /// </summary>
    public abstract Type Type { get; }

    public string Note
    {
      get{ return _Note; }
      set{ _Note=value; }
    }

    public string Email
    {
      get{ return _Email; }
      set{ _Email=value; }
    }

    public string Phone
    {
      get{ return _Phone; }
      set{ _Phone=value; }
    }

    public bool IsSender
    {
      get{ return _IsSender; }
      set{ _IsSender=value; }
    }

    public string Blocker
    {
      get{ return _Blocker; }
      set{ _Blocker=value; }
    }

    #region / Банковские счета /
    public IList BankAccounts { get{ return _BankAccounts; } }

    /// <summary>
    /// Основной счет; BankAccount.Delete сбрасывает его, если удаляется он.
    /// </summary>
    public IBankAccount DefaultBankAccount { get; set; }

    /// <summary>
    /// The explicit interface member maps MainBankAccount onto DefaultBankAccount, so both names
    /// read and write one value. RussianTaxInfoUtil.CopyBankAccounts sets it through this name.
    /// </summary>
    IBankAccount IBankAccounted.MainBankAccount
    {
      get{ return DefaultBankAccount; }
      set{ DefaultBankAccount=value; }
    }

    /// <summary>
    /// The new account is built with this subject as its owner and appended to the list. It does
    /// not become the default account, even when it is the first one.
    /// </summary>
    public IBankAccount AddBankAccount(IBank b)
    {
      BankAccount ba = new BankAccount(this);
      ba.Bank = b;
      _BankAccounts.Add(ba);
      return ba;
    }
    #endregion

    #region / Контакты /
    public IList ContactInfos { get{ return _ContactInfos; } }

    IList IContacted.Contacts { get{ return _ContactInfos; } }

    public IContactInfo AddContactInfo(IContactType ct)
    {
      ContactInfo ci = new ContactInfo(this);
      ci.ContactType = ct;
      _ContactInfos.Add(ci);
      return ci;
    }
    #endregion

    /// <summary>
    /// Both properties read from the single FullNumberingSettings created with the instance, so the
    /// incoming and outgoing objects stay the same across calls.
    /// </summary>
    public INumberingSettings IncomingNumberingSettings { get{ return _NumberingSettings.IncomingNumberingSettings; } }
    public INumberingSettings OutcomingNumberingSettings { get{ return _NumberingSettings.OutcomingNumberingSettings; } }

    /// <summary>
    /// Does nothing here; it is virtual so derived classes can add behaviour.
    /// </summary>
    public virtual void StartEdit(ITransaction t)
    {
    }
  }

  /// <summary>
  /// Адрес без отношения к какой-либо сущности.
  /// </summary>
  public class Address : IAddress
  {
    public string ZipCode { get; set; }
    public string Province { get; set; }
    public string City { get; set; }
    public string AddressLine { get; set; }
  }

  /// <summary>
  /// Набор из почтового, юридического и фактического адресов с типами адреса по умолчанию и для
  /// уведомлений.
  /// </summary>
  public class FullDefAddressed : IFullDefNotifyAddressed
  {
    /// <summary>
    /// Three separate Address objects are created once. The getters return these objects, so edits
    /// made through the interfaces go straight into them.
    /// </summary>
    private Address _Address = new Address();
    private Address _LegalAddress = new Address();
    private Address _RealAddress = new Address();

    public IAddress Address { get{ return _Address; } }
    public IAddress LegalAddress { get{ return _LegalAddress; } }
    public IAddress RealAddress { get{ return _RealAddress; } }
    public UI.AddressType DefaultAddressType { get; set; }
    public UI.AddressType AddressTypeForNotify { get; set; }

    public IAddress DefaultAddress
    {
      get
      {
        // Post returns Address, Real returns RealAddress, and Legal or any other value returns
        // LegalAddress. Legal is the first member of the enum, so a new instance returns
        // LegalAddress.
        switch (DefaultAddressType)
        {
          case UI.AddressType.Post: return Address;
          case UI.AddressType.Real: return RealAddress;
          default: return LegalAddress;
        }
      }
    }
  }

  /// <summary>
  /// ФИО физического лица.
  /// </summary>
  public class NaturalPersonName : INaturalPersonName
  {
    public string FirstName { get; set; }
    public string MiddleName { get; set; }
    public string LastName { get; set; }
  }

  public class NaturalPersonPassport : INaturalPersonPassportInfo
  {
    public string Series { get; set; }
    public string Number { get; set; }
    public string WhoIssued { get; set; }
    public DateTime? DateOfIssuance { get; set; }
  }
}
