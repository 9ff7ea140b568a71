' Adapts the contact store to the economic import's subject home. StartTransaction replaces the
' ContactDS buffer and returns a ContactTransaction. AddLegalPerson and AddNaturalPerson then
' append typed rows to that buffer, and the transaction's commit writes the whole buffer via
' ContactBO on the database transaction it began. Duplicate lookup queries the database by name
' and then by INN, not the buffer. StartTransaction has to come before any Add call, because the
' buffer is created there.
Imports GALRIRIX.BLL
Imports GALRIRIX.Economic.Objects
Imports GALRIRIX.Economic.Subjects
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.Common
Imports GALRIRIX.Economic.Import
Imports System.Linq
Imports GALRIRIX.GARTARO.Common

Namespace GALRIRIX.GARTARO.Interop

  Public Class ContactsHome
    Implements GALRIRIX.Economic.Subjects.IHome


#Region " Interface Mebers "

#Region " new_members "

    Public Function StartTransaction() As GALRIRIX.BLL.ITransaction Implements GALRIRIX.Economic.Subjects.IHome.StartTransaction
      ' A fresh dataset per transaction, so rows added under an earlier transaction are not
      ' written again. An Add call made before the first StartTransaction finds _contactData still
      ' Nothing.
      _contactData = New ContactDS()
      ' The transaction begins on _connection as soon as it is constructed.
      Return New AccountTransactionCommit.ContactTransaction(Me, _connection)
    End Function

    Public ReadOnly Property TimeProvider() As ITimeProvider Implements GALRIRIX.Economic.Subjects.IHome.TimeProvider
      Get
        Return _timeProvider
      End Get
    End Property

    Public ReadOnly Property CustomFields() As System.Collections.IList Implements GALRIRIX.Economic.Subjects.IHome.CustomFields
      Get
        Return Nothing
      End Get
    End Property

    Public Function AddLegalPerson(ByVal t As BLL.ITransaction) As ILegalPerson Implements GALRIRIX.Economic.Subjects.IHome.AddLegalPerson
      ' The row is created against _contactData but joins the table only on AddContactRow; type_id
      ' marks it as a legal entity.
      Dim nr As ContactDS.ContactRow = ContactBO.NewContactRow(_contactData)
      nr.type_id = DBCommon.GetGuid(DBCommon.ContactType.ЮрЛицо)

      _contactData.Contact.AddContactRow(nr)
      Return New LegalPerson(nr)

    End Function

    Public Function AddNaturalPerson(ByVal t As BLL.ITransaction) As INaturalPerson Implements GALRIRIX.Economic.Subjects.IHome.AddNaturalPerson
      Dim nr As ContactDS.ContactRow = ContactBO.NewContactRow(_contactData)
      ' Same path as AddLegalPerson, differing only in the contact type stored and the wrapper
      ' returned.
      nr.type_id = DBCommon.GetGuid(DBCommon.ContactType.ФизЛицо)

      _contactData.Contact.AddContactRow(nr)
      Return New NaturalPerson(nr)
    End Function

    Public Function FindDuplicate(ByVal em As IEconomicItem) As IEconomicItem Implements GALRIRIX.Economic.Subjects.IHome.FindDuplicate
      ' Only decides which wrapper to return; the database match is found the same way for both
      ' kinds of person.
      Dim is_nat As Boolean = GetType(INaturalPerson).IsAssignableFrom(em.Type)
      Dim name As String = String.Empty
      Dim inn As String = String.Empty
      GetNameAndINN(DirectCast(em, ISubject), name, inn)
      Dim nr As ContactDS.ContactRow = FindContact(name, inn)
      If nr Is Nothing Then
        Return Nothing
      Else
        If is_nat Then
          Return New NaturalPerson(nr)
        Else
          Return New LegalPerson(nr)
        End If
      End If
    End Function
    ''' <summary>
    ''' For a legal person the name is ShortName. For a natural person it is the last, first and
    ''' middle names, each trimmed and joined by single spaces: last "Ivanov ", first " Petr" and an
    ''' empty middle give "Ivanov Petr". The final Trim drops the leading space left when the last
    ''' name is empty, so an empty last name with first "Petr" gives "Petr". Both kinds take their
    ''' INN through IRussianTaxInfo.
    ''' </summary>
    Private Sub GetNameAndINN(ByVal em As ISubject, ByRef name As String, ByRef inn As String)
      Dim is_nat As Boolean = GetType(INaturalPerson).IsAssignableFrom(em.Type)
      If is_nat = False Then
        Dim lem As ILegalPerson = DirectCast(em, ILegalPerson)
        name = lem.ShortName
        inn = DirectCast(lem, IRussianTaxInfo).INN
      Else
        Dim nem As INaturalPerson = DirectCast(em, INaturalPerson)
        If Not String.IsNullOrEmpty(nem.LastName) Then
          name = nem.LastName.Trim
        End If
        If Not String.IsNullOrEmpty(nem.FirstName) Then
          name += " " & nem.FirstName.Trim
        End If
        If Not String.IsNullOrEmpty(nem.MiddleName) Then
          name += " " & nem.MiddleName.Trim
        End If
        name = name.Trim
        inn = DirectCast(nem, IRussianTaxInfo).INN
      End If
    End Sub
    ''' <summary>
    ''' A name match wins. The INN is searched only when the name finds nothing and the INN is not
    ''' blank. Only the first returned row is used, so several contacts with the same name resolve
    ''' to whichever ContactBO lists first.
    ''' </summary>
    Private Function FindContact(ByVal name As String, ByVal inn As String) As ContactDS.ContactRow
      Dim rows As ContactDS
      rows = ContactBO.ExistsByName(name, New Guid)
      If rows Is Nothing OrElse rows.Contact.Count = 0 Then
        If (inn IsNot Nothing AndAlso inn.Trim.Length > 0) Then
          rows = ContactBO.ExistsByINN(inn, New Guid)
        End If
      End If
      If rows Is Nothing OrElse rows.Contact.Count = 0 Then
        Return Nothing
      Else
        Return rows.Contact(0)
      End If
    End Function

    Public ReadOnly Property EconomicItems() As System.Collections.IList Implements GALRIRIX.Economic.Subjects.IHome.EconomicItems
      Get
        Return Nothing
      End Get
    End Property

    ''' <summary>
    ''' Always reports True; the setter discards the assigned value.
    ''' </summary>
    Public Property UseInitialForDuplicates() As Boolean Implements GALRIRIX.Economic.Subjects.IHome.UseInitialForDuplicates
      Get
        Return True
      End Get
      Set(ByVal value As Boolean)
      End Set
    End Property

    Public Function AddCustomField(ByVal em As GALRIRIX.Economic.Import.IEconomicItem, ByVal name As String, ByVal value As String) As GALRIRIX.Economic.Import.ICustomField Implements GALRIRIX.Economic.Subjects.IHome.AddCustomField
      Return Nothing
    End Function

#End Region

    ''' <summary>
    ''' Buffer of contacts added under the current transaction; ContactTransaction reads it through
    ''' the home at commit time.
    ''' </summary>
    Public _contactData As ContactDS
#End Region


#Region " Members "

    Private _connection As DbConnection
    Private _timeProvider As SimpleTimeProvider = New SimpleTimeProvider

#End Region

#Region " Constructors "

    Public Sub New(ByVal connection As DbConnection)
      _connection = connection
    End Sub

#End Region


    Public ReadOnly Property AddedItems() As System.Collections.IList Implements GALRIRIX.Economic.Subjects.IHome.AddedItems
      Get
        Return Nothing
      End Get
    End Property

    Public Sub PreviewRow(ByVal row As GALRIRIX.Economic.Import.PreviewRowBase) Implements GALRIRIX.Economic.Subjects.IHome.PreviewRow

    End Sub

    Public Sub ChangeFields(ByVal item As GALRIRIX.Economic.Import.IEconomicItem) Implements GALRIRIX.Economic.Subjects.IHome.ChangeFields
      ' Copies the first bank account into the flat Bank* fields of a LegalPerson. Other item
      ' types and persons without accounts are left untouched. BIK, KS and the branch name are set
      ' only when the bank has BankInfo.
      If TypeOf (item) Is LegalPerson Then
        Dim LP As LegalPerson = DirectCast(item, LegalPerson)
        If LP.BankAccounts.Count > 0 Then
          Dim ba As IBankAccount = DirectCast(LP.BankAccounts(0), IBankAccount)
          LP.BankRS = ba.RS
          If ba.Bank IsNot Nothing Then
            LP.BankName = ba.Bank.Name
            If ba.Bank.BankInfo IsNot Nothing Then
              LP.BankBIK = ba.Bank.BankInfo.BIK
              LP.BankKS = ba.Bank.BankInfo.KS
              LP.BankBranchName = ba.Bank.BankInfo.RKC
            End If
          End If
        End If
      End If
    End Sub

  End Class

End Namespace


Namespace AccountTransactionCommit

  ''' <summary>
  ''' Holds a ReadCommitted DbTransaction begun in the constructor. Subclasses supply only DoCommit,
  ''' which must write through _transaction so its changes commit or roll back together.
  ''' </summary>
  Friend MustInherit Class TransactionBase
    Implements GALRIRIX.BLL.ITransaction

#Region " Members "

    Friend _connection As DbConnection
    Friend _transaction As DbTransaction = Nothing

    Private Shared _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(TransactionBase))

#End Region

#Region " Constructors "

    Public Sub New(ByVal connection As DbConnection)
      _connection = connection
      StartTransaction()
    End Sub

#End Region

#Region " Methods "

    Protected MustOverride Sub DoCommit()

    Public Function StartTransaction() As GALRIRIX.BLL.ITransaction
      _transaction = _connection.BeginTransaction(IsolationLevel.ReadCommitted)
      Return Me
    End Function

    ''' <summary>
    ''' Only logs when there is no transaction. The exception is thrown and caught here just to give
    ''' the log entry a stack trace, and the caller then carries on.
    ''' </summary>
    Private Sub CheckTransaction()
      If _transaction Is Nothing Then
        Try
          Throw New Exception()
        Catch ex As Exception
          _log.Error("transaction is null!", ex)
        End Try
      End If
    End Sub

    ''' <summary>
    ''' Errors are not rethrown: they are shown to the user and the transaction is rolled back, so a
    ''' caller cannot tell from Commit alone whether anything was saved.
    ''' </summary>
    Public Sub Commit() Implements GALRIRIX.BLL.ITransaction.Commit
      Try
        CheckTransaction()
        DoCommit()
        _transaction.Commit()
        ' Cleared after the commit. On an exception the error box is shown and _transaction is
        ' rolled back and cleared, so the connection is left without an open transaction.
        _transaction = Nothing
      Catch ex As Exception
        GALRIRIX.GARTARO.Common.Alert.ShowErrorBox(ex)
        If _transaction IsNot Nothing Then _transaction.Rollback()
        _transaction = Nothing
      End Try
    End Sub

    Public Sub Rollback() Implements GALRIRIX.BLL.ITransaction.Rollback
      CheckTransaction()
      _transaction.Rollback()
    End Sub

    Public ReadOnly Property Warnings() As System.Collections.IEnumerable Implements GALRIRIX.BLL.ITransaction.Warnings
      Get
        Return Nothing
      End Get
    End Property

#End Region

  End Class

  ''' <summary>
  ''' Keeps the home rather than the dataset, so the commit writes whatever _contactData holds at
  ''' that moment.
  ''' </summary>
  Friend Class ContactTransaction
    Inherits TransactionBase

#Region " Members "

    Protected _home As GALRIRIX.GARTARO.Interop.ContactsHome

#End Region

#Region " Constructors "

    Public Sub New(ByVal home As GALRIRIX.GARTARO.Interop.ContactsHome, ByVal connection As DbConnection)
      MyBase.New(connection)
      Me._home = home
    End Sub

#End Region

#Region " Methods "

    Protected Overrides Sub DoCommit()
      ContactBO.Create(_home._contactData, _transaction)
    End Sub

#End Region

  End Class

End Namespace
