Imports System.Threading
Imports GALRIRIX.Common.Sys
Imports GALRIRIX.GARTARO.Interop

''' <summary>A procedure with its estate written to the exchange file and read back under another manager.</summary>
Public Class ProcedureExchangeTests
    Implements IClassFixture(Of DatabaseFixture)

    Public Sub New(ByVal fixture As DatabaseFixture)
    End Sub

    Private Shared Function NewManager(ByVal lastname As String) As Guid
        Dim ds As New ManagerDS()
        Dim row = ManagerBO.NewManagerRow(ds)
        row.lastname = lastname
        row.firstname = "Иван"
        ds.Manager.AddManagerRow(row)
        ManagerBO.Update(ds)
        Return row.manager_id
    End Function

    <Fact>
    Public Sub ProcedureExportedToXmlIsImportedBack()
        Dim deptors As New DeptorDS()
        Dim deptor = DeptorBO.NewDeptorRow(deptors)
        deptors.Deptor.AddDeptorRow(deptor)
        deptor.name = "ООО Обмен " & Guid.NewGuid().ToString("N").Substring(0, 6)
        deptor.inn = "7701000001"
        Dim procedures As New ManagerProcedureDS()
        Dim procedure = ManagerProcedureBO.NewManagerProcedureRow(procedures)
        procedures.ManagerProcedure.AddManagerProcedureRow(procedure)
        procedure.manager_id = NewManager("Петров")
        procedure.deptor_id = DeptorBO.Create(deptors)
        procedure.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Konkurs)
        procedure.procedure_start = New Date(2024, 3, 1)
        procedure.verdict_id = "А40-7/2024"
        Dim manProcId = ManagerProcedureBO.Create(procedures)
        Dim estate As New ItemListDS()
        Dim item = ItemListBO.NewItemListRow(estate)
        item.manproc_id = manProcId
        item.name = "Склад"
        item.price_balance = 120000
        estate.ItemList.AddItemListRow(item)
        ItemListBO.Create(estate)
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")

        Dim export As New ProcedureExport(manProcId, procedure.deptor_id, procedure.procedure_id, file,
                                          True, True, "1.0", True, True, True, True)
        export.StartExport(New ManualResetEvent(False))
        Assert.Equal(State.Completed, export.ProcArgs.State)

        Dim receiver = NewManager("Сидоров")
        Dim import As New ImportProcedure(receiver, file, False, True, True, True, True, True, True)
        Assert.Equal("1.0", import.ImportGARTAROVersion(file))
        import.StartImport(New ManualResetEvent(False))

        Dim imported = Assert.Single(ManagerProcedureBO.GetByManagerId(receiver).ManagerProcedure)
        Assert.Equal("А40-7/2024", imported.verdict_id)
        Assert.Equal(procedure.procedure_id, imported.procedure_id)
        Assert.NotEqual(procedure.deptor_id, imported.deptor_id)
        Assert.Equal(deptor.name, DeptorBO.GetById(imported.deptor_id, Nothing).Deptor(0).name)
        Dim importedItem = Assert.Single(ItemListBO.GetList(imported.manproc_id).ItemList)
        Assert.Equal("Склад", importedItem.name)
        Assert.Equal(120000.0, importedItem.price_balance)
    End Sub
End Class
