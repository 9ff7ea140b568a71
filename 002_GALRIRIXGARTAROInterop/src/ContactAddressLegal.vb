' Presents the first set of address columns in one contact row (region1, a_address, city,
' post_index) through IAddress. It reads and writes the row directly and keeps no copy of the
' values. ContactPerson builds one instance lazily and returns it for both its legal and its real
' address, so edits through either land in the same columns.
Namespace GALRIRIX.GARTARO.Interop
Public Class ContactAddressLegal : Implements Economic.Subjects.IAddress
    Private _contact As GARTARO.Data.ContactDS.ContactRow

    Public Sub New(ByVal contact As GARTARO.Data.ContactDS.ContactRow)
        _contact = contact
    End Sub

    Public Property Province() As String Implements Economic.Subjects.IAddress.Province
        Get
            Return _contact.region1
        End Get
        Set(ByVal value As String)
            ' Every setter in this class ignores null or empty input. An address part can
            ' therefore be replaced but never cleared from here, and the previous column value
            ' stays.
            If Not String.IsNullOrEmpty(value) Then _contact.region1 = value
        End Set
    End Property

    Public Property AddressLine() As String Implements Economic.Subjects.IAddress.AddressLine
        Get
            Return _contact.a_address
        End Get
        Set(ByVal value As String)
            If Not String.IsNullOrEmpty(value) Then _contact.a_address = value
        End Set
    End Property

    Public Property City() As String Implements Economic.Subjects.IAddress.City
        Get
            Return _contact.city
        End Get
        Set(ByVal value As String)
            If Not String.IsNullOrEmpty(value) Then _contact.city = value
        End Set
    End Property

    Public Property ZipCode() As String Implements Economic.Subjects.IAddress.ZipCode
        Get
            Return _contact.post_index
        End Get
        Set(ByVal value As String)
            If Not String.IsNullOrEmpty(value) Then _contact.post_index = value
        End Set
    End Property
End Class
End Namespace
