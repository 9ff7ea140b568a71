' Base adapter that exposes one contact row as a subject for the Economic interfaces. Phone,
' email, note, INN and the addresses read and write the row's columns directly. LegalPerson and
' NaturalPerson inherit it and reach the same row through the protected _contact field. Address
' wrappers are created on first use and cached per instance. Custom fields and the classification
' codes are not stored; their getters return fresh empty values.
Namespace GALRIRIX.GARTARO.Interop
Public Class ContactPerson
    Implements Economic.Subjects.IPhoned, Economic.Subjects.IFullAddressed, Economic.Import.ICustomFields, Economic.Import.INoteable, Economic.Subjects.ISubject, Economic.Subjects.IRussianTaxInfo, Economic.Subjects.IManaged
    Protected _contact As GARTARO.Data.ContactDS.ContactRow
    Public Sub New(ByVal contact As GARTARO.Data.ContactDS.ContactRow)
        Me._contact = contact
        ' Wrapping any row marks its bank data as structured, so constructing this object already
        ' changes the row.
        _contact.bank_is_structured = True
    End Sub

    ''' <summary>
    ''' Delete and StartEdit have no Implements clause and empty bodies, so calling them leaves the
    ''' row as it is.
    ''' </summary>
    Public Sub Delete(ByVal t As GALRIRIX.BLL.ITransaction)
    End Sub

    Public Sub StartEdit(ByVal t As GALRIRIX.BLL.ITransaction)

    End Sub

    Public Property Phone() As String Implements Economic.Subjects.IPhoned.Phone
        Get
            Return _contact.phone
        End Get
        Set(ByVal value As String)
            _contact.phone = value
        End Set
    End Property
    ''' <summary>
    ''' Both caches start as Nothing and are filled on first access by the properties below. Each
    ''' one wraps this same _contact row.
    ''' </summary>
    Protected _address_legal As ContactAddressLegal
    Protected _address_post As ContactAddressPost
    Public ReadOnly Property Address() As GALRIRIX.Economic.Subjects.IAddress Implements Economic.Subjects.IFullAddressed.Address, Economic.Subjects.ISubject.Address
        Get
            If _address_post Is Nothing Then
                _address_post = New ContactAddressPost(_contact)
            End If
            Return _address_post
        End Get
    End Property

    Public ReadOnly Property LegalAddress() As GALRIRIX.Economic.Subjects.IAddress Implements Economic.Subjects.IFullAddressed.LegalAddress
        Get
            If _address_legal Is Nothing Then
                _address_legal = New ContactAddressLegal(_contact)
            End If
            Return _address_legal
        End Get
    End Property

    ''' <summary>
    ''' Returns the same cached ContactAddressLegal as LegalAddress, so the real and legal address
    ''' are one object over the region1, a_address, city and post_index columns.
    ''' </summary>
    Public ReadOnly Property RealAddress() As GALRIRIX.Economic.Subjects.IAddress Implements Economic.Subjects.IFullAddressed.RealAddress
        Get
            If _address_legal Is Nothing Then
                _address_legal = New ContactAddressLegal(_contact)
            End If
            Return _address_legal
        End Get
    End Property
    
    ''' <summary>
    ''' A new empty ArrayList is built on each read, so anything added to the returned list is not
    ''' kept.
    ''' </summary>
    Public ReadOnly Property CustomFields() As IList Implements Economic.Import.ICustomFields.CustomFields
        Get
            Return New ArrayList
        End Get
    End Property

    Public Property Note() As String Implements Economic.Import.INoteable.Note
        Get
            Return _contact.description
        End Get
        Set(ByVal value As String)
            _contact.description = value
        End Set
    End Property

    Public Property Email() As String Implements Economic.Subjects.IPhoned.Email
        Get
            Return _contact.email
        End Get
        Set(ByVal value As String)
            _contact.email = value
        End Set
    End Property

    ''' <summary>
    ''' GetType gives the runtime type, so for a LegalPerson or NaturalPerson this returns the
    ''' derived class, not ContactPerson.
    ''' </summary>
    Public ReadOnly Property Type() As System.Type Implements Economic.Subjects.ISubject.Type
        Get
            Return Me.GetType
        End Get
    End Property

    Public Property INN() As String Implements Economic.Subjects.IRussianTaxInfo.INN
        Get
            Return _contact.inn
        End Get
        Set(ByVal value As String)
            _contact.inn = value
        End Set
    End Property

    Public Property OKFS() As String Implements Economic.Subjects.IRussianTaxInfo.OKFS
        Get
            ' OKFS, OKOPF, OKPO and OKVED always read as empty, and their setters discard the
            ' value.
            Return String.Empty
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Property OKOPF() As String Implements Economic.Subjects.IRussianTaxInfo.OKOPF
        Get
            Return String.Empty
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Property OKPO() As String Implements Economic.Subjects.IRussianTaxInfo.OKPO
        Get
            Return String.Empty
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Property OKVED() As String Implements Economic.Subjects.IRussianTaxInfo.OKVED
        Get
            Return String.Empty
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public ReadOnly Property Chief() As GALRIRIX.Economic.Subjects.IChiefInfo Implements Economic.Subjects.IRussianTaxInfo.Chief
        Get
            ' A new ChiefInfo is built on each read, so changes made to one returned object are
            ' not seen by the next read.
            Return New Economic.Subjects.Mock.ChiefInfo
        End Get
    End Property
End Class
End Namespace
