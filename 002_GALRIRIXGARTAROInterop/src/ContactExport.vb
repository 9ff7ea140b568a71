' Adapts rows of the GARTARO ContactDS to the Subjects interfaces used by the Economic import, so
' an importer can create and fill contacts through Home. Home.AddLegalPerson and AddNaturalPerson
' each create a new ContactRow in Home's own ContactDS and add it to the Contact table. They then
' wrap the row in an Organization or Person and append the wrapper to the list that EconomicItems
' returns. Property writes on a wrapper go straight to its row, while Address builds a fresh
' Address object from the row on every read. Several interface members return empty strings or
' Nothing and ignore assignments, and the transaction arguments are not used.
Imports Subjects = GALRIRIX.Economic.Subjects
Imports Import = GALRIRIX.Economic.Import
Imports Data = GALRIRIX.GARTARO.Data
Imports BLL = GALRIRIX.BLL

Namespace GALRIRIX.GARTARO.Interop
Public Class ContactExport

    ''' <summary>
    ''' Plain holder for the four address strings handed out by the wrappers' Address property; it
    ''' is not linked to any ContactRow.
    ''' </summary>
    Public Class Address
        Implements Subjects.IAddress

        ''' <summary>
        ''' Backing fields: styp holds ZipCode, snasp holds AddressLine, sul holds City and sprizn
        ''' holds Province; all four start as empty strings until assigned.
        ''' </summary>
        Dim styp As String = ""
        Dim snasp As String = ""
        Dim sul As String = ""
        Dim sprizn As String = ""

        Public Property Province() As String Implements Subjects.IAddress.Province
            Get
                Return sprizn
            End Get
            Set(ByVal Value As String)
                sprizn = Value
            End Set
        End Property

        Public Property AddressLine() As String Implements Subjects.IAddress.AddressLine
            Get
                Return Me.snasp
            End Get
            Set(ByVal Value As String)
                Me.snasp = Value
            End Set
        End Property

        Public Property City() As String Implements Subjects.IAddress.City
            Get
                Return Me.sul
            End Get
            Set(ByVal Value As String)
                Me.sul = Value
            End Set
        End Property

        Public Property ZipCode() As String Implements Subjects.IAddress.ZipCode
            Get
                Return Me.styp
            End Get
            Set(ByVal Value As String)
                Me.styp = Value
            End Set
        End Property
    End Class


    ''' <summary>
    ''' Legal-person view over one ContactRow; the row passed to the constructor is held by
    ''' reference, so writes through this object change that row in whatever ContactDS contains it.
    ''' </summary>
    Public Class Organization
        Implements Subjects.ILegalPerson, Import.ICustomFields

        Private Contact As Data.ContactDS.ContactRow
        Public Sub New(ByVal contact_row As Data.ContactDS.ContactRow)
            Me.Contact = contact_row
        End Sub

        ''' <summary>
        ''' Reads return ContactFullName, but writes set only lastname, so a value written here may
        ''' not read back unchanged.
        ''' </summary>
        Public Property Name() As String Implements Subjects.ILegalPerson.Name
            Get
                Return Me.Contact.ContactFullName
            End Get
            Set(ByVal Value As String)
                Me.Contact.lastname = Value
            End Set
        End Property

        ''' <summary>
        ''' NameTo is not stored: reads give String.Empty and assigned values are dropped; Email and
        ''' Note below follow the same rule.
        ''' </summary>
        Public Property NameTo() As String Implements Subjects.ILegalPerson.NameTo
            Get
                Return String.Empty
            End Get
            Set(ByVal value As String)

            End Set
        End Property

        ''' <summary>
        ''' Same mapping as Name: ContactFullName on read, lastname on write.
        ''' </summary>
        Public Property ShortName() As String Implements Subjects.ILegalPerson.ShortName
            Get
                Return Me.Contact.ContactFullName
            End Get
            Set(ByVal Value As String)
                Me.Contact.lastname = Value
            End Set
        End Property

        Public Property Email() As String Implements Subjects.ILegalPerson.Email
            Get
                Return String.Empty
            End Get
            Set(ByVal Value As String)

            End Set
        End Property

        Public Property Note() As String Implements Subjects.ILegalPerson.Note
            Get
                Return String.Empty
            End Get
            Set(ByVal Value As String)

            End Set
        End Property

        ''' <summary>
        ''' Builds a new Address on every read from post_index, city, region1 and a_address, so
        ''' edits made to the returned object never reach the row; set the row fields to change the
        ''' address.
        ''' </summary>
        Public ReadOnly Property Address() As Subjects.IAddress Implements Subjects.ISubject.Address
            Get
                Dim add As New Address
                add.ZipCode = Me.Contact.post_index
                add.City = Me.Contact.city
                add.Province = Me.Contact.region1
                add.AddressLine = Me.Contact.a_address
                Return add
            End Get
        End Property

        Public Sub Delete(ByVal t As BLL.ITransaction)

        End Sub

        Public Sub StartEdit(ByVal t As BLL.ITransaction)

        End Sub

        ''' <summary>
        ''' Returns the runtime type, so an instance reports Organization rather than an interface
        ''' type.
        ''' </summary>
        Public ReadOnly Property Type() As System.Type Implements Import.IEconomicItem.Type
            Get
                Return Me.GetType
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing rather than an empty list, so callers must check for Nothing before
        ''' enumerating.
        ''' </summary>
        Public ReadOnly Property CustomFields() As System.Collections.IList Implements Import.ICustomFields.CustomFields
            Get
                Return Nothing
            End Get
        End Property
    End Class


    ''' <summary>
    ''' Natural-person view over one ContactRow: FirstName, MiddleName and LastName read and write
    ''' the row's firstname, middlename and lastname columns directly, unlike Organization, which
    ''' reads a combined name.
    ''' </summary>
    Public Class Person
        Implements Subjects.INaturalPerson, Import.ICustomFields

        Private Contact As Data.ContactDS.ContactRow
        Public Sub New(ByVal contact_row As Data.ContactDS.ContactRow)
            Me.Contact = contact_row
        End Sub

        Public Property FirstName() As String Implements Subjects.INaturalPerson.FirstName
            Get
                Return Me.Contact.firstname
            End Get
            Set(ByVal Value As String)
                Me.Contact.firstname = Value
            End Set
        End Property

        Public Property MiddleName() As String Implements Subjects.INaturalPerson.MiddleName
            Get
                Return Me.Contact.middlename
            End Get
            Set(ByVal Value As String)
                Me.Contact.middlename = Value
            End Set
        End Property

        Public Property LastName() As String Implements Subjects.INaturalPerson.LastName
            Get
                Return Me.Contact.lastname
            End Get
            Set(ByVal Value As String)
                Me.Contact.lastname = Value
            End Set
        End Property

        Public Property Email() As String Implements Subjects.INaturalPerson.Email
            Get
                Return String.Empty
            End Get
            Set(ByVal Value As String)

            End Set
        End Property

        Public Property Note() As String Implements Subjects.INaturalPerson.Note
            Get
                Return String.Empty
            End Get
            Set(ByVal Value As String)

            End Set
        End Property

        ''' <summary>
        ''' Same construction as Organization.Address: a detached copy of the row's address columns
        ''' on each read.
        ''' </summary>
        Public ReadOnly Property Address() As Subjects.IAddress Implements Subjects.ISubject.Address
            Get
                Dim add As New Address
                add.ZipCode = Me.Contact.post_index
                add.City = Me.Contact.city
                add.Province = Me.Contact.region1
                add.AddressLine = Me.Contact.a_address
                Return add
            End Get
        End Property

        Public Sub Delete(ByVal t As BLL.ITransaction)

        End Sub

        Public Sub StartEdit(ByVal t As BLL.ITransaction)

        End Sub

        Public ReadOnly Property Type() As System.Type Implements Import.IEconomicItem.Type
            Get
                Return Me.GetType
            End Get
        End Property

        Public ReadOnly Property CustomFields() As System.Collections.IList Implements Import.ICustomFields.CustomFields
            Get
                Return Nothing
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Keeps every created wrapper in itemList and every row in the one in-memory ContactDS _contacts.
    ''' </summary>
    Public Class Home
        Implements Subjects.IHome

        Private itemList As New ArrayList
        Private _contacts As New Data.ContactDS

        ''' <summary>
        ''' Both Add methods ignore the transaction t; the new row lives only in _contacts, and
        ''' nothing in this class writes it to a database.
        ''' </summary>
        Public Function AddLegalPerson(ByVal t As BLL.ITransaction) As Subjects.ILegalPerson Implements Subjects.IHome.AddLegalPerson

            ' The row is added to _contacts.Contact before it is wrapped, so edits made through the
            ' wrapper go to a row that is already in the table.
            Dim Contact As Data.ContactDS.ContactRow = Data.BO.ContactBO.NewContactRow(_contacts)
            _contacts.Contact.AddContactRow(Contact)

            ' Wrappers are appended in creation order, so EconomicItems lists organizations and
            ' persons interleaved exactly as they were added.
            Dim addperson As New Organization(Contact)
            Me.itemList.Add(addperson)
            Return addperson
        End Function

        ''' <summary>
        ''' Same steps as AddLegalPerson, but the row is wrapped as a Person.
        ''' </summary>
        Public Function AddNaturalPerson(ByVal t As BLL.ITransaction) As Subjects.INaturalPerson Implements Subjects.IHome.AddNaturalPerson

            Dim Contact As Data.ContactDS.ContactRow = Data.BO.ContactBO.NewContactRow(_contacts)
            _contacts.Contact.AddContactRow(Contact)

            Dim addperson As New Person(Contact)
            Me.itemList.Add(addperson)

            Return addperson
        End Function

        ''' <summary>
        ''' Returns the internal ArrayList itself, so adding or removing through this list changes
        ''' Home's state.
        ''' </summary>
        Public ReadOnly Property EconomicItems() As System.Collections.IList Implements Subjects.IHome.EconomicItems
            Get
                Return Me.itemList
            End Get
        End Property

        ''' <summary>
        ''' Never reports a duplicate, so every item the importer offers is treated as new.
        ''' </summary>
        Public Function FindDuplicate(ByVal em As Import.IEconomicItem) As Import.IEconomicItem Implements Subjects.IHome.FindDuplicate
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns Nothing; passing the result to AddLegalPerson or AddNaturalPerson has no effect
        ''' because those methods ignore it.
        ''' </summary>
        Public Function StartTransaction() As BLL.ITransaction Implements Subjects.IHome.StartTransaction
            Dim t As BLL.ITransaction = Nothing

            Return t
        End Function

        ''' <summary>
        ''' A new SimpleTimeProvider is created on each read; no provider instance is kept.
        ''' </summary>
        Public ReadOnly Property TimeProvider() As GALRIRIX.Common.ITimeProvider Implements Subjects.IHome.TimeProvider
            Get
                Return New GALRIRIX.Common.SimpleTimeProvider
            End Get
        End Property

        ''' <summary>
        ''' Always reads False and ignores assignments.
        ''' </summary>
        Public Property UseInitialForDuplicates() As Boolean Implements Subjects.IHome.UseInitialForDuplicates
            Get
                Return False
            End Get
            Set(ByVal Value As Boolean)

            End Set
        End Property

        Public ReadOnly Property CustomFields() As System.Collections.IList Implements Subjects.IHome.CustomFields
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing rather than itemList; the created wrappers are reachable only through
        ''' EconomicItems.
        ''' </summary>
        Public ReadOnly Property AddedItems() As System.Collections.IList Implements Subjects.IHome.AddedItems
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Creates no field and returns Nothing, so custom values offered by the importer are
        ''' dropped.
        ''' </summary>
        Public Function AddCustomField(ByVal em As Import.IEconomicItem, ByVal name As String, ByVal value As String) As Import.ICustomField Implements Subjects.IHome.AddCustomField
            Return Nothing
        End Function

        Public Sub PreviewRow(ByVal row As Import.PreviewRowBase) Implements Subjects.IHome.PreviewRow

        End Sub

        Public Sub ChangeFields(ByVal item As Import.IEconomicItem) Implements Subjects.IHome.ChangeFields

        End Sub
    End Class

End Class
End Namespace
