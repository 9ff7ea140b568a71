Namespace GALRIRIX.GARTARO.Domain.PersonalProperty.PropertyItemsSerialization
''' <summary>Real estate: ItemType "0" land, "1" building, "2" premises, "4" other; with its address, kind (Category), cadastral number and area.</summary>
Public Class ImmovableItem
    Inherits PropertyItem

    Public Property Address As New PropertyAddress
    Public Property Category As String
    Public Property CadastralNumber As String
    Public Property Area As String
End Class
End Namespace
