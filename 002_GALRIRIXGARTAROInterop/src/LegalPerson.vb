' Specialises ContactPerson for organisations. Name, KPP and OGRN map onto the inherited contact
' row, and bank details are plain properties over the row's bank columns. The IBankAccounted
' members have no link to those columns: the account list lives in memory and belongs to this
' instance alone.
Namespace GALRIRIX.GARTARO.Interop
Public Class LegalPerson : Inherits ContactPerson
    Implements Economic.Subjects.ILegalPerson, Economic.Subjects.IRussianTaxInfoLegalPerson, Economic.Subjects.IBankAccounted, Economic.Subjects.IAdditionalDataLegalPerson
    Public Sub New(ByVal contact As GARTARO.Data.ContactDS.ContactRow)
        MyBase.New(contact)
    End Sub

    ''' <summary>
    ''' Name and ShortName both read and write the lastname column, so whichever is set last wins.
    ''' NaturalPerson.LastName uses the same column.
    ''' </summary>
    Public Property Name() As String Implements Economic.Subjects.ILegalPerson.Name
        Get
            Return _contact.lastname
        End Get
        Set(ByVal value As String)
            _contact.lastname = value
        End Set
    End Property

    Public Property ShortName() As String Implements Economic.Subjects.ILegalPerson.ShortName
        Get
            Return _contact.lastname
        End Get
        Set(ByVal value As String)
            _contact.lastname = value
        End Set
    End Property

    Public Property NameTo() As String Implements Economic.Subjects.ILegalPerson.NameTo
        Get
            Return String.Empty
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Property KPP() As String Implements Economic.Subjects.IRussianTaxInfoLegalPerson.KPP
        Get
            Return _contact.kpp
        End Get
        Set(ByVal value As String)
            _contact.kpp = value
        End Set
    End Property

    Public Property OGRN() As String Implements Economic.Subjects.IRussianTaxInfoLegalPerson.OGRN
        Get
            Return _contact.ogrn
        End Get
        Set(ByVal value As String)
            _contact.ogrn = value
        End Set
    End Property


    ''' <summary>
    ''' Created on the first read of BankAccounts and never written to the row, so it lives only as
    ''' long as this wrapper.
    ''' </summary>
    Private _ba As IList

    Public Function AddBankAccount(ByVal b As GALRIRIX.Economic.Subjects.IBank) As GALRIRIX.Economic.Subjects.IBankAccount Implements GALRIRIX.Economic.Subjects.IBankAccounted.AddBankAccount
        ' Returns Nothing and adds nothing to BankAccounts, whatever bank is passed.
        Return Nothing
    End Function
    ''' <summary>
    ''' The Bank properties have no Implements clause, so they can only be reached through a
    ''' LegalPerson reference. Each maps one-to-one to a column, for example BankKS to
    ''' bank_korrschet and BankRS to bank_schet.
    ''' </summary>
    Public Property BankName() As String
        Get
            Return _contact.bank_name
        End Get
        Set(ByVal value As String)
            _contact.bank_name = value
        End Set
    End Property
    Public Property BankBranchName() As String
        Get
            Return _contact.bank_branch_name
        End Get
        Set(ByVal value As String)
            _contact.bank_branch_name = value
        End Set
    End Property

    Public Property BankBIK() As String
        Get
            Return _contact.bank_bik
        End Get
        Set(ByVal value As String)
            _contact.bank_bik = value
        End Set
    End Property

    Public Property BankKS() As String
        Get
            Return _contact.bank_korrschet
        End Get
        Set(ByVal value As String)
            _contact.bank_korrschet = value
        End Set
    End Property

    Public Property BankRS() As String
        Get
            Return _contact.bank_schet
        End Get
        Set(ByVal value As String)
            _contact.bank_schet = value
        End Set
    End Property

    Public ReadOnly Property BankAccounts() As IList Implements GALRIRIX.Economic.Subjects.IBankAccounted.BankAccounts
        Get
            If _ba Is Nothing Then
                _ba = New ArrayList
            End If
            Return _ba
        End Get
    End Property

    Public Property MainBankAccount() As GALRIRIX.Economic.Subjects.IBankAccount Implements GALRIRIX.Economic.Subjects.IBankAccounted.MainBankAccount
        Get
            ' No main account is ever reported, and the setter discards the value.
            Return Nothing
        End Get
        Set(ByVal value As GALRIRIX.Economic.Subjects.IBankAccount)

        End Set
    End Property
End Class
End Namespace
