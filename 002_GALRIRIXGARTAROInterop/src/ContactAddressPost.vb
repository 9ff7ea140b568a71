' Gives the same IAddress mapping as ContactAddressLegal, but over the row's second column set
' (region2, a_address2, city2, post_index2). ContactPerson.Address creates one instance on first
' access and caches it. Every caller then shares this wrapper, and each write goes straight into
' the underlying row.
Namespace GALRIRIX.GARTARO.Interop
Public Class ContactAddressPost : Implements Economic.Subjects.IAddress

    Private _contact As GARTARO.Data.ContactDS.ContactRow

    Public Sub New(ByVal contact As GARTARO.Data.ContactDS.ContactRow)
        _contact = contact
    End Sub

    Public Property Province() As String Implements Economic.Subjects.IAddress.Province
        Get
            Return _contact.region2
        End Get
        Set(ByVal value As String)
            ' As in the legal address, this setter and the others drop null or empty values and
            ' leave the stored value unchanged.
            If Not String.IsNullOrEmpty(value) Then _contact.region2 = value
        End Set
    End Property

    Public Property AddressLine() As String Implements Economic.Subjects.IAddress.AddressLine
        Get
            Return _contact.a_address2
        End Get
        Set(ByVal value As String)
            If Not String.IsNullOrEmpty(value) Then _contact.a_address2 = value
        End Set
    End Property

    Public Property City() As String Implements Economic.Subjects.IAddress.City
        Get
            Return _contact.city2
        End Get
        Set(ByVal value As String)
            If Not String.IsNullOrEmpty(value) Then _contact.city2 = value
        End Set
    End Property

    Public Property ZipCode() As String Implements Economic.Subjects.IAddress.ZipCode
        Get
            Return _contact.post_index2
        End Get
        Set(ByVal value As String)
            If Not String.IsNullOrEmpty(value) Then _contact.post_index2 = value
        End Set
    End Property
End Class
End Namespace
