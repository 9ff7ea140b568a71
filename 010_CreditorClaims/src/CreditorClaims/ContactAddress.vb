Namespace CreditorClaims
''' <summary>A contact's name, address and id as the report preview page takes them (JSON).</summary>
Public Class ContactAddress(Of TName, TAddress, TId)
    Public Property Name As TName
    Public Property Address As TAddress
    Public Property Id As TId

    Public Sub New(ByVal name As TName, ByVal address As TAddress, ByVal id As TId)
        Me.Name = name
        Me.Address = address
        Me.Id = id
    End Sub
End Class
End Namespace
