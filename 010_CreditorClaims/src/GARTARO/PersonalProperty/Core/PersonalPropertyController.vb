' Stores citizen property objects as ItemList rows flagged is_personal and reads them back as
' PersonalPropertyItem, with their JSON parsed into loose dictionaries. It also lists and renames
' ItemGroup rows. Creating and listing items go through the business-object classes; the group
' list is queried directly on the stored connection.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Domain.PersonalProperty.PropertyItemsSerialization
Imports GARTARO.PersonalProperty.Core.Interfaces
Imports Newtonsoft.Json

Namespace GARTARO.PersonalProperty.Core
''' <summary>
''' Keeps the objects of a citizen debtor's property as personal items of the procedure (ItemList,
''' is_personal, the object as JSON, its report text as name), numbered after the procedure's items.
''' </summary>
Public Class PersonalPropertyController
    Implements IPersonalPropertyController

    ''' <summary>
    ''' Only GetPersonalPropertyGroups uses this connection; the other methods go through the BO
    ''' classes.
    ''' </summary>
    Private ReadOnly _connection As IDbConnection

    Public Sub New(ByVal connection As IDbConnection)
        _connection = connection
    End Sub

    Public Function CreateImmovableObject(ByVal manprocId As Guid, ByVal item As ImmovableItem) As Guid Implements IPersonalPropertyController.CreateImmovableObject
        Dim ds As New ItemListDS()
        Dim row = ItemListBO.NewItemListRow(ds)
        row.manproc_id = manprocId
        ' The new item takes the next number after the procedure's highest, e.g. a last number of
        ' 7 gives 8. A number above 32767 does not fit Short, and CShort throws.
        row.item_number = CShort(ItemListBO.GetLastNumber(manprocId) + 1)
        ' The report text serves as both the shown name and report_string.
        row.name = item.ReportString
        row.report_string = item.ReportString
        row.comment = item.Description
        row.quantity = 1
        row.is_personal = True
        row.is_available = True
        ' The whole object is kept as JSON so that GetPersonalPropertyList can return its fields.
        row.json = JsonConvert.SerializeObject(item)
        ds.ItemList.AddItemListRow(row)
        ItemListBO.Create(ds)
        ' Returns the id the row holds after Create.
        Return row.item_id
    End Function

    Public Function GetPersonalPropertyList(ByVal manprocId As Guid) As IList(Of GALRIRIX.GARTARO.Domain.PersonalProperty.PersonalPropertyItem) Implements IPersonalPropertyController.GetPersonalPropertyList
        ' Without a target type, JavaScriptSerializer.DeserializeObject returns Dictionary(Of
        ' String, Object) and Object() graphs, so Item carries untyped data.
        Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer()
        Return ItemListBO.GetByManprocIdAndisPersonal(manprocId).ItemList.Select(Function(row) New GALRIRIX.GARTARO.Domain.PersonalProperty.PersonalPropertyItem With {
            .Id = row.item_id, .GroupId = If(row.Isgroup_idNull(), Guid.Empty, row.group_id), .Number = If(row.Isitem_numberNull(), 0, row.item_number),
            .Name = If(row.IsnameNull(), String.Empty, row.name), .IsExcluded = Not row.Isitem_excludeNull() AndAlso row.item_exclude,
            .Item = If(row.IsjsonNull() OrElse String.IsNullOrEmpty(row.json), Nothing, serializer.DeserializeObject(row.json))}).ToList()
    End Function

    Public Function GetPersonalPropertyGroups() As List(Of GALRIRIX.GARTARO.Domain.PersonalProperty.PersonalPropertyGroup) Implements IPersonalPropertyController.GetPersonalPropertyGroups
        ' COALESCE treats a null flag as not a personal group; results are ordered by report
        ' order, then by name.
        Dim groups = DataAccess.Fill(_connection, New ItemGroupDS().ItemGroup, "SELECT * FROM ItemGroup WHERE COALESCE(is_personal_property_group, false) ORDER BY report_order_by, name")
        Return groups.Select(Function(row) New GALRIRIX.GARTARO.Domain.PersonalProperty.PersonalPropertyGroup With {.Id = row.group_id, .Title = row.Name}).ToList()
    End Function

    ''' <summary>The property group of the id; Nothing when there is none.</summary>
    Public Function GetPersonalPropertyGroupById(ByVal groupId As Guid) As GALRIRIX.GARTARO.Domain.PersonalProperty.PersonalPropertyGroup
        Dim groups = ItemGroupBO.GetById(groupId).ItemGroup
        ' An unknown id gives Nothing rather than an error.
        If groups.Count = 0 Then Return Nothing
        Return New GALRIRIX.GARTARO.Domain.PersonalProperty.PersonalPropertyGroup With {.Id = groupId, .Title = groups(0).Name}
    End Function

    ''' <summary>Writes the group's title as its name.</summary>
    Public Sub UpdatePersonalPropertyGroup(ByVal group As GALRIRIX.GARTARO.Domain.PersonalProperty.PersonalPropertyGroup)
        Dim ds = ItemGroupBO.GetById(group.Id)
        ds.ItemGroup(0).Name = group.Title
        ItemGroupBO.Update(ds)
    End Sub
End Class
End Namespace
