Namespace GALRIRIX.GARTARO.Domain.PersonalProperty.PropertyItemsSerialization
''' <summary>Where an object of property is, as one text.</summary>
Public Class PropertyAddress
    Public Property FullAddress As String
End Class
End Namespace
