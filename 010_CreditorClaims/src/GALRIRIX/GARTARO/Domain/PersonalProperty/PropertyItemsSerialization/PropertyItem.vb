Namespace GALRIRIX.GARTARO.Domain.PersonalProperty.PropertyItemsSerialization
''' <summary>
''' An object of a citizen's property as its record keeps it (ItemList.json of a personal item):
''' its type, name, description, who owns it, and the texts for the report and the inventory.
''' </summary>
Public Class PropertyItem
    Public Property ItemType As String
    Public Property Name As String
    Public Property Description As String
    ''' <summary>"0": the debtor's own.</summary>
    Public Property OwnershipType As String = "0"
    Public Property ReportString As String
    Public Property InventoryReport As String
    Public Property IsExcluded As Boolean
End Class
End Namespace
