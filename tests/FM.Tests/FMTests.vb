' Tests the file side of procedures: where an asset's photos are kept, how they are listed, how
' they move to the next procedure, and which file names are valid. DatabaseFixture opens the
' global connection once per test class and points the settings and the case folder root at a
' unique temporary folder. The helpers then save a manager, a debtor, a procedure and an asset in
' that order, each using the id returned by the step before.
Imports Npgsql
Imports GALRIRIX.GARTARO.FM

''' <summary>
''' Opens g_Connection on the local test database that scripts/db.sh prepares and keeps the
''' settings, with the root of the case folders, in a temporary folder.
''' </summary>
Public Class DatabaseFixture
    ''' <summary>
    ''' A new Guid per fixture instance keeps the case folders of separate runs apart.
    ''' </summary>
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "fm-tests-" & Guid.NewGuid().ToString())

    Public Sub New()
        Settings.SettingsFileName = Path.Combine(Root, "settings.config")
        ' Case folders are built under this root, which puts every photo folder of these tests
        ' inside Root.
        Settings.Instance.AFMRoot = Path.Combine(Root, "ПАУ")
        ' An already open global connection is reused. A new one is opened only when there is none
        ' or it is not open.
        If DBCommon.g_Connection Is Nothing OrElse DBCommon.g_Connection.State <> ConnectionState.Open Then
            Dim conn As New NpgsqlConnection("Host=localhost;Port=5432;Database=gartaro;Username=gartaro;Password=gartaro")
            conn.Open()
            DBCommon.g_Connection = conn
        End If
    End Sub
End Class

Public Class PhotoTests
    Implements IClassFixture(Of DatabaseFixture)

    Private ReadOnly _fixture As DatabaseFixture

    Public Sub New(ByVal fixture As DatabaseFixture)
        _fixture = fixture
    End Sub

    Private Shared Function NewManager() As Guid
        Dim ds As New ManagerDS()
        Dim row = ManagerBO.NewManagerRow(ds)
        row.lastname = "Сидоров"
        row.firstname = "Петр"
        row.middlename = "Ильич"
        ds.Manager.AddManagerRow(row)
        ManagerBO.Update(ds)
        Return row.manager_id
    End Function

    Private Shared Function NewDeptor(ByVal name As String) As Guid
        Dim ds As New DeptorDS()
        Dim row = DeptorBO.NewDeptorRow(ds)
        ds.Deptor.AddDeptorRow(row)
        row.name = name
        row.inn = "7701000000"
        ' The name is set after the row is added but before DeptorBO.Create saves it. Create
        ' returns the new debtor id.
        Return DeptorBO.Create(ds)
    End Function

    Private Shared Function NewProcedure(ByVal managerId As Guid, ByVal deptorId As Guid, ByVal type As DBCommon.ManagerProcedureType) As Guid
        Dim ds As New ManagerProcedureDS()
        Dim row = ManagerProcedureBO.NewManagerProcedureRow(ds)
        ds.ManagerProcedure.AddManagerProcedureRow(row)
        row.manager_id = managerId
        row.deptor_id = deptorId
        row.procedure_id = DBCommon.GetGuid(type)
        row.procedure_start = New Date(2024, 3, 1)
        Return ManagerProcedureBO.Create(ds)
    End Function

    ''' <summary>An asset of the procedure in a group of its own.</summary>
    Private Shared Function NewItem(ByVal manprocId As Guid) As Guid
        Dim groups As New ItemGroupDS()
        Dim group = ItemGroupBO.NewItemGroupRow(groups)
        group.name = "Транспорт"
        group.manproc_id = manprocId
        groups.ItemGroup.AddItemGroupRow(group)
        ItemGroupBO.Create(groups)
        Dim items As New ItemListDS()
        Dim item = ItemListBO.NewItemListRow(items)
        item.manproc_id = manprocId
        item.group_id = group.group_id
        item.name = "Автомобиль"
        item.item_number = 1
        items.ItemList.AddItemListRow(item)
        ItemListBO.Create(items)
        ' The id is read from the item row after ItemListBO.Create.
        Return item.item_id
    End Function

    <Fact>
    Public Sub PhotosPutIntoAnAssetsCaseFolderAreListedWithoutPreviewsAndBindings()
        Dim managerId = NewManager()
        Dim deptorId = NewDeptor("ООО Василек")
        Dim manprocId = NewProcedure(managerId, deptorId, DBCommon.ManagerProcedureType.Konkurs)
        Dim itemId = NewItem(manprocId)

        Dim photos As New PhotoBO(itemId, manprocId)
        Dim caseFolder = CommonFM.GetProcFolderPathByNameDeptor(managerId, "ООО Василек", DBCommon.GetGuid(DBCommon.ManagerProcedureType.Konkurs))
        ' The photo folder is the procedure's case folder plus "Фотографии" and the item id.
        Assert.Equal(Path.Combine(caseFolder, "Фотографии", itemId.ToString()), photos.RootFolder)
        Assert.StartsWith(_fixture.Root, photos.RootFolder)
        Assert.Equal(0, photos.GetItemsCount())

        ' The writes need the folder to exist, so constructing PhotoBO is expected to have created
        ' it.
        File.WriteAllBytes(Path.Combine(photos.RootFolder, "фасад.jpg"), New Byte() {1, 2, 3})
        File.WriteAllBytes(Path.Combine(photos.RootFolder, "preview-фасад.jpeg"), New Byte() {1})
        File.WriteAllBytes(Path.Combine(photos.RootFolder, "альбом.bnd"), New Byte() {1})

        ' A fresh instance is used for the listing after the files were written.
        Dim again As New PhotoBO(itemId, manprocId)
        ' Of the three files only the plain photo counts. The preview-prefixed file and the .bnd
        ' file are left out.
        Assert.Equal(1, again.GetItemsCount())
        Assert.Equal("фасад.jpg", again.GetItemNameById(0))
        ' An index past the listed photos gives an empty name.
        Assert.Equal("", again.GetItemNameById(1))
        Assert.Equal(3L, New FileInfo(Path.Combine(again.RootFolder, again.GetItemNameById(0))).Length)
    End Sub

    <Fact>
    Public Sub ANewAssetGathersItsPhotosInAnEmptiedTempFolder()
        Dim manprocId = NewProcedure(NewManager(), NewDeptor("ООО Ландыш"), DBCommon.ManagerProcedureType.Konkurs)
        ' Guid.Empty stands for an asset not yet saved. Its photos go to the "temp" folder under
        ' TempFolder.
        Dim first As New PhotoBO(Guid.Empty, manprocId)
        Assert.Equal(Path.Combine(Settings.Instance.TempFolder, "temp"), first.RootFolder)
        File.WriteAllText(Path.Combine(first.RootFolder, "прежний.jpg"), "x")

        ' A second instance for a new asset is expected to start with that temp folder emptied, so
        ' the earlier file is gone.
        Dim second As New PhotoBO(Guid.Empty, manprocId)
        Assert.Equal(0, second.GetItemsCount())
        Assert.False(File.Exists(Path.Combine(second.RootFolder, "прежний.jpg")))
    End Sub

    <Fact>
    Public Sub PhotosOfAnAssetGoToTheMatchingAssetOfTheNextProcedure()
        Dim managerId = NewManager()
        Dim deptorId = NewDeptor("ООО Ромашка")
        Dim observation = NewProcedure(managerId, deptorId, DBCommon.ManagerProcedureType.Nabludenie)
        Dim konkurs = NewProcedure(managerId, deptorId, DBCommon.ManagerProcedureType.Konkurs)
        ' Both items come from NewItem with the same group name, item name and number, one in each
        ' procedure of the same debtor.
        Dim oldItem = NewItem(observation)
        Dim nextItem = NewItem(konkurs)
        File.WriteAllText(Path.Combine(New PhotoBO(oldItem, observation).RootFolder, "кузов.jpg"), "x")

        ' The copy is addressed by manager, the old and new procedure types and the debtor. The
        ' photo is then expected under the new procedure's item.
        PhotoBO.CopyFotosToNewProcFolder(managerId, DBCommon.GetGuid(DBCommon.ManagerProcedureType.Nabludenie),
                                         DBCommon.GetGuid(DBCommon.ManagerProcedureType.Konkurs), deptorId)

        Dim copied As New PhotoBO(nextItem, konkurs)
        Assert.Equal(1, copied.GetItemsCount())
        Assert.Equal("кузов.jpg", copied.GetItemNameById(0))
    End Sub

    <Fact>
    Public Sub FileNamesWithForbiddenCharactersOrAnEndingDotOrSpaceAreRejected()
        Assert.True(CommonFM.IsValidFileName("Отчет АУ.v2"))
        ' A colon is forbidden. So is an ending dot or space, and an empty name fails too.
        Assert.False(CommonFM.IsValidFileName("Отчет: май"))
        Assert.False(CommonFM.IsValidFileName("Отчет."))
        Assert.False(CommonFM.IsValidFileName("Отчет "))
        Assert.False(CommonFM.IsValidFileName(""))
    End Sub

End Class
