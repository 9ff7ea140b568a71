Namespace GALRIRIX.GARTARO.Domain.PersonalProperty
''' <summary>An object of a citizen debtor's property (a personal item of ItemList): its row's fields and the object its json keeps.</summary>
Public Class PersonalPropertyItem
    Public Property Id As Guid
    Public Property GroupId As Guid
    Public Property Number As Integer
    Public Property Name As String
    Public Property IsExcluded As Boolean
    ''' <summary>The object as ItemList.json holds it (names and values as written there); Nothing without json.</summary>
    Public Property Item As Object
End Class
End Namespace
