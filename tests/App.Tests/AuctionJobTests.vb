Imports System.IO
Imports System.Windows.Forms
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Interop
Imports GALRIRIX.GARTARO.Domain.Procedures
Imports GARTARO.Data.CS.ProcedureRegister

' The auction file and the manager's report file of a procedure registered through its
' registration form, with only what the registration and the manager's row fill.
Public Class AuctionJobTests
    Implements IClassFixture(Of DatabaseFixture)

    Private ReadOnly _mark As String = Guid.NewGuid().ToString("N").Substring(0, 10)
    Private ReadOnly _managerId As Guid = Guid.NewGuid()
    Private ReadOnly _userId As Guid = Guid.NewGuid()
    Private ReadOnly _procedureId As New Guid("00000006-0000-0000-0000-000000000000") ' the seeded "Конкурсное производство"

    Public Sub New(ByVal fixture As DatabaseFixture)
        DataAccess.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, sex, inn) VALUES (@p0, 'Торгов', 'Иван', 'Петрович', TRUE, '772200112299')", Nothing, _managerId)
        DataAccess.Execute("INSERT INTO UserList (user_id, login, accesslevel, manager_id) VALUES (@p0, @p1, 1, @p2)", Nothing, _userId, "auction-" & _mark, _managerId)
        GartaroState.CurrentUser = New GARTARO.Domain.User With {.Id = _userId}
    End Sub

    ' The typed-in procedure (ProcedureRegistrar's ProcedureCreateForm, then its SaveProcedure).
    Private Function Register() As CourtProcedureInfo
        Dim info As New CourtProcedureInfo()
        Using form As New ProcedureCreateForm(info, _managerId, True, True)
            form.Show()
            form.cmbProcedureType.SelectedItem = form.cmbProcedureType.Items.Cast(Of ProcedureDS.ProcedureRow)().Single(Function(p) p.procedure_id = _procedureId)
            form.txtShortName.Text = "ООО Торги " & _mark
            form.txtCaseNumber.Text = "А40-1/2024"
            form.txtOrderDate.Text = "01.03.2024"
            form.txtCourt.Text = "Арбитражный суд " & _mark
            form.btnRegister.PerformClick()
            info = form.CourtProcInfo
        End Using
        Call New ProcedureRegistrar(_managerId, _userId).SaveProcedure(info)
        ' The end of the procedure's term, which the registration leaves to the procedure's card.
        DataAccess.Execute("UPDATE ManagerProcedure SET procedure_finish = @p1 WHERE manproc_id = @p0", Nothing, info.ManProcId, #9/1/2024#)
        Return info
    End Function

    ''' <summary>A log the job's worker is still writing, read without keeping it from writing.</summary>
    Private Shared Function ReadShared(ByVal path As String) As String
        Using reader As New StreamReader(New FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Return reader.ReadToEnd()
        End Using
    End Function

    ' The service menu's export to the auction (FormExportToAuction) writes the debtor's estate
    ' object and, finished, closes itself; its import (FormImportFromAuction) reads the file back (an object the auction
    ' didn't link is reported as not imported).
    <Fact>
    Public Sub AuctionFileIsWrittenAndReadBack()
        Dim info = Register()
        Dim items As New ItemListDS()
        Dim item = ItemListBO.NewItemListRow(items)
        item.manproc_id = info.ManProcId
        item.group_id = DBCommon.GetGuid(DBCommon.SystemItemGroups.matAssets)
        item.name = "Станок " & _mark
        item.comment = String.Empty
        item.inventory_number = "000007"
        item.valuta = "шт."
        item.price_permanent = 1000
        item.at_balance = True
        item.is_available = True
        items.ItemList.AddItemListRow(item)
        ItemListBO.Create(items)
        Dim file = Path.Combine(Path.GetTempPath(), "auction-" & _mark & ".zpc")

        Using export As New FormExportToAuction(_managerId, info.Debtor.Id, _procedureId)
            export.Show()
            export.TextBoxPathExcel.Text = file
            LookupImportJobTests.Find(Of Button)(export, "btnNext").PerformClick()
            LookupImportJobTests.WaitUntil(Function() export.LogFileName <> "" AndAlso ReadShared(export.LogFileName).Contains("Экспорт закончен."))
            Dim exportLog = ReadShared(export.LogFileName)
            Assert.True(exportLog.Contains("Экспортирован объект: Станок " & _mark), exportLog)
            ' Finished, the form closes itself: closing it asks no question of cancelling.
            LookupImportJobTests.WaitUntil(Function() Not export.Visible)
            Assert.False(export.Visible)
        End Using
        Assert.True(IO.File.Exists(file))

        Using import As New FormImportFromAuction()
            import.Show()
            import.TextBoxPathExcel.Text = file
            LookupImportJobTests.Find(Of Button)(import, "btnNext").PerformClick()
            LookupImportJobTests.WaitUntil(Function() import.LogFileName <> "" AndAlso ReadShared(import.LogFileName).Contains("Импорт закончен."))
            Assert.Contains("'Станок " & _mark & "'", ReadShared(import.LogFileName))
        End Using
    End Sub

    ' An auction file (FormImportFromAuction) with the estate's object the auction linked to it and
    ' sold: the object is stored as sold, with the contract's date, price and number.
    <Fact>
    Public Sub SaleOfALinkedObjectIsStored()
        Dim info = Register()
        Dim items As New ItemListDS()
        Dim item = ItemListBO.NewItemListRow(items)
        item.manproc_id = info.ManProcId
        item.group_id = DBCommon.GetGuid(DBCommon.SystemItemGroups.matAssets)
        item.name = "Станок " & _mark
        item.price_permanent = 1000
        items.ItemList.AddItemListRow(item)
        ItemListBO.Create(items)
        Dim auction As New GALRIRIX.SROExpert.Client.ManagerProcedure()
        auction.SetType(GALRIRIX.SROExpert.Client.ReportMetainfo.TypeKind.AuctionTo)
        auction.deptor = New GALRIRIX.SROExpert.Client.Organization("ООО Торги " & _mark, "ООО Торги " & _mark, "")
        auction.Massa = New ArrayList From {New GALRIRIX.SROExpert.Client.FixedAssets With {
            .name = item.name, .link = New GALRIRIX.SROExpert.Client.ObjLink(item.item_id),
            .sale = New GALRIRIX.SROExpert.Client.Contract("Д-7", #4/1/2024#, "Станок", 1500D, Nothing)}}
        Dim file = Path.Combine(Path.GetTempPath(), "auction-sold-" & _mark & ".zpc")
        auction.SaveZipped(file)

        Using import As New FormImportFromAuction()
            import.Show()
            import.TextBoxPathExcel.Text = file
            LookupImportJobTests.Find(Of Button)(import, "btnNext").PerformClick()
            LookupImportJobTests.WaitUntil(Function() import.LogFileName <> "" AndAlso ReadShared(import.LogFileName).Contains("Импорт закончен."))
        End Using
        Dim stored = ItemListBO.GetById(item.item_id).ItemList.Single()
        Assert.Equal({"True", "01.04.2024", "1500", "Д-7"}, {CStr(stored.item_sold), stored.date_sold.ToString("dd.MM.yyyy"), CStr(stored.price_sold), stored.sold_contract_number})
    End Sub

    ' The service menu's "ServicePrepareReport" (MainMenuController.PrepareReport): the manager's
    ' report document packed with the procedure's data into the report file, which reads back as a
    ' report of the registered debtor with the document inside.
    <Fact>
    Public Sub ReportFileIsPreparedAndReadBack()
        Dim info = Register()
        Dim document = Path.Combine(Path.GetTempPath(), "report-" & _mark & ".doc")
        IO.File.WriteAllText(document, "Отчёт " & _mark)
        Dim file = Path.Combine(Path.GetTempPath(), "report-" & _mark & ".zpc")

        Dim warnings = 0
        ' The warning of what the registration leaves open (the manager's fee) is closed.
        ProcedureJobTests.ClosingWindows(Sub() MainMenuController.PrepareReport(info.ManProcId, document, file), Sub(f) warnings += 1)
        Assert.Equal(1, warnings)

        Dim report = GALRIRIX.SROExpert.Client.ManagerProcedure.LoadZipped(file)
        Assert.Equal("ООО Торги " & _mark, CType(report.deptor, GALRIRIX.SROExpert.Client.Organization).briefname)
        Assert.Equal("А40-1/2024", report.dealNumber)
        Dim copy = Path.Combine(Path.GetTempPath(), "report-" & _mark & "-back.doc")
        GALRIRIX.SROExpert.Client.ManagerProcedure.GetWordReport(file, copy)
        Assert.Equal("Отчёт " & _mark, IO.File.ReadAllText(copy))
    End Sub

End Class
