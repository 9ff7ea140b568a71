' Maps a lookup dataname such as contact.bank to lookup settings and turns the user's selection
' into Guid keys. Each InitLookup subclass answers to one Name, which is matched against the
' dataname's first dot-separated segment. The base Create remembers the dataname for Type, and a
' subclass calls it before building its LookupSettings. After selection, GetResult converts the
' chosen row and rows to ids through Id.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.UIBase.Lookup

Public MustInherit Class InitLookup

#Region " Public "

    Public MustOverride ReadOnly Property Name() As String

    Protected Shared ReadOnly SepChar As Char() = New Char() {"."c}

    Protected Sub New()
    End Sub

    ''' <summary>
    ''' Recognises four row types by their key column; any other object, Nothing included, yields
    ''' Guid.Empty rather than failing.
    ''' </summary>
    Private Shared Function Id(ByVal obj As Object) As Guid
        If TypeOf obj Is ContactDS.ContactRow Then
            Return DirectCast(obj, ContactDS.ContactRow).contact_id
        ElseIf TypeOf obj Is DeptorsDebtDS.DeptorsDebtRow Then
            Return DirectCast(obj, DeptorsDebtDS.DeptorsDebtRow).ID
        ElseIf TypeOf obj Is AssemblyRepresentativeDS.AssemblyRepresentativeRow Then
            Return DirectCast(obj, AssemblyRepresentativeDS.AssemblyRepresentativeRow).repr_id
        ElseIf TypeOf obj Is DeptorAccountDS.DeptorAccountRow Then
            Return DirectCast(obj, DeptorAccountDS.DeptorAccountRow).deptor_account_id
        Else
            Return Guid.Empty
        End If
    End Function

    Private _dataname As String
    ''' <summary>
    ''' The base returns Nothing, and settings of Nothing make LookupProps.Init return Nothing.
    ''' </summary>
    Public Overridable Function Create(ByVal dataname As String) As LookupSettings
        _dataname = dataname
        Return Nothing
    End Function

    ''' <summary>
    ''' This is valid only after Create has stored a dataname; for example, Contact.Bank gives
    ''' contact.
    ''' </summary>
    Public Overridable ReadOnly Property Type() As String
        Get
            Return _dataname.Split(SepChar)(0).ToLower
        End Get
    End Property

    ''' <summary>
    ''' select_item receives a boxed Guid, not the row, and select_items a new ArrayList with one
    ''' Guid for each row from SelectRows(True).
    ''' </summary>
    Public Sub GetResult(ByVal MyState As ILookupState, ByRef select_item As Object, ByRef select_items As ICollection)
        select_item = Id(MyState.SelectItem)
        Dim arr As New ArrayList
        For Each row As System.Data.DataRow In MyState.SelectRows(True)
            arr.Add(Id(row))
        Next
        select_items = arr
    End Sub

#End Region

End Class

Public Class InitLookupContact
    Inherits InitLookup

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "contact"
        End Get
    End Property

    Public Overrides Function Create(ByVal dataname As String) As LookupSettings
        MyBase.Create(dataname)
        Dim settings As LookupSettings

        Dim filter As LookupFilter
        Dim TL As TypeLookup = TypeLookup.Lookup
        ' The second segment picks the filter, so the dataname needs at least one dot. For
        ' example, contact.bank selects ContactsBank and also switches to the light lookup form,
        ' and any unknown segment falls back to LFilters.Contacts.
        Select Case dataname.Split(SepChar)(1).ToLower
            Case "person"
                filter = LFilters.ContactsPerson
            Case "company"
                filter = LFilters.ContactsCompany
            Case "judg"
                filter = LFilters.ContactsJudg
            Case "press"
                filter = LFilters.ContactsPress
            Case "other"
                filter = LSuiteFilters.ContactsAndChildren
            Case "bank"
                filter = LFilters.ContactsBank
                TL = TypeLookup.LightLookup
            Case "tax"
                filter = LFilters.ContactsTax
            Case "commissioner"
                filter = LFilters.ContactsCommissioner
            Case "selfcontrol"
                filter = LFilters.ContactsSelfControl
            Case Else
                filter = LFilters.Contacts
        End Select
        settings = New LookupSettings("Выбор контрагента", New LookupFilter() {filter}, TL)

        Return settings
    End Function

End Class
