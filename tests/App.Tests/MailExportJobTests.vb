Imports CreditorClaims
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

' The outgoing mail's "Печать описи вложений ф.107" and "Экспорт в MS Excel". The section's controller
' can't be built under Mono (its constructor reaches the WPF main window): each test goes through what
' the command calls, with the report library set up as the start sets it (InitReportLib).
Public Class MailExportJobTests
    Implements IClassFixture(Of DatabaseFixture), IDisposable

    Private ReadOnly _manProcId As Guid = Guid.NewGuid()
    Private ReadOnly _addressee As String = "ПАО Банк " & Guid.NewGuid().ToString("N")

    Public Sub New(ByVal fixture As DatabaseFixture)
        Dim procedureId = Guid.NewGuid(), managerId = Guid.NewGuid(), deptorId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO ProcedureList (procedure_id, name, managertitle) VALUES (@p0, @p1, 'Конкурсный управляющий')", Nothing, procedureId, "Процедура " & procedureId.ToString("N"))
        DataAccess.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, sex) VALUES (@p0, 'Сидоров', 'Олег', 'Ильич', TRUE)", Nothing, managerId)
        DataAccess.Execute("INSERT INTO Deptor (deptor_id, name, sex) VALUES (@p0, 'ООО Опись', 0)", Nothing, deptorId)
        DataAccess.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, deptor_id, procedure_id, closed) VALUES (@p0, @p1, @p2, @p3, FALSE)", Nothing, _manProcId, managerId, deptorId, procedureId)
        GALRIRIX.ReportLib.Config.TheInstance.TplDir = Path.Combine(Settings.Instance.AXsltTemplateRoot, "ngeneration")
        GALRIRIX.ReportLib.Config.TheInstance.TmpDir = Settings.Instance.TempFolder
        GALRIRIX.ReportLib.DocumentFactory.TheInstance.Reset()
        GALRIRIX.ReportLib.DocumentFactory.TheInstance.LoadDocumentMetainfo()
        GALRIRIX.GARTARO.Reports.Documents.TheInstance.Init()
        GALRIRIX.PostRegisters.Documents.TheInstance.Init()
        ' An outgoing letter with a declared value, as its card (DictionaryMeasureDialog) stores it.
        Dim ds As New MailOutDS()
        Dim letter = MailOutBO.NewMailOutRow(ds)
        letter.manproc_id = _manProcId
        letter.mail_number = "1"
        letter.sender = _addressee
        letter.sender_address = "г. Тверь, ул. Советская, 1"
        letter.document_name = "Требование о погашении задолженности"
        letter.send_date = Date.Today
        letter.declared_amount = 150
        ds.MailOut.AddMailOutRow(letter)
        MailOutBO.Create(ds)
    End Sub

    ' The metadata is loaded once a start: the next test class loads it again.
    Public Sub Dispose() Implements IDisposable.Dispose
        GALRIRIX.ReportLib.DocumentFactory.TheInstance.Reset()
    End Sub

    ' The generated page the report library keeps in skeleton mode (the temporary folder's newest).
    Private Shared Function Generate(ByVal job As Action) As String
        Dim before = Directory.GetFiles(Settings.Instance.TempFolder, "*.html")
        GALRIRIX.ReportLib.Config.TheInstance.SkeletonMode = True
        Try
            job()
        Finally
            GALRIRIX.ReportLib.Config.TheInstance.SkeletonMode = False
        End Try
        Return Directory.GetFiles(Settings.Instance.TempFolder, "*.html").Except(before).Single()
    End Function

    ' "Печать описи вложений ф.107" on a selected letter: the inventory of its enclosures names its
    ' addressee and address, its document with the declared value, and the manager who sends it.
    <Fact>
    Public Sub InventoryOfALetterIsPrinted()
        Dim page = Generate(Sub() Cases.MailOutController.PrintInventory(_manProcId, MailOutBO.GetByManProcId(_manProcId).MailOut))
        Dim text = File.ReadAllText(page, GALRIRIX.ReportLib.Document.Encoding)
        For Each expected In {"ОПИСЬ ВЛОЖЕНИЯ", _addressee, "г. Тверь, ул. Советская, 1", "Требование о погашении задолженности", "150", "Сидоров Олег Ильич"}
            Assert.Contains(expected, text)
        Next
    End Sub

    ' "Экспорт в MS Excel": the list of outgoing letters in the section's grid becomes a workbook
    ' (read as Excel reads the page it is made of) that holds the letter.
    <Fact>
    Public Sub OutgoingListIsExportedToExcel()
        Dim grid As New Xceed.Grid.GridControl()
        grid.DataSource = MailOutBO.GetByManProcId(_manProcId).MailOut
        Dim page = Generate(Sub() WinFormsHelpers.ExportGridReport(grid))
        Dim book = New Global.Excel.ApplicationClass().Workbooks.Open(page)
        Dim cells = book.Worksheets(1).UsedRange.Cast(Of Global.Excel.Range)().Select(Function(cell) CStr(cell.Text)).ToList()
        Assert.Contains(_addressee, cells)
        Assert.Contains("Требование о погашении задолженности", cells)
    End Sub
End Class
