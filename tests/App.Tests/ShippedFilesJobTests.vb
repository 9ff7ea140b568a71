Imports System.Windows.Forms
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Domain.Procedures
Imports GALRIRIX.GARTARO.Reports
Imports GALRIRIX.GARTARO.Reports.BO
Imports GARTARO.Data.CS.ProcedureRegister

' The templates and files the program ships and its screens open: the documents the meeting page
' offers, the postal register of 034 on a fresh profile (the building claims' registry and import
' template are in RegistryJobTests).
Public Class ShippedFilesJobTests
    Implements IClassFixture(Of DatabaseFixture)

    Private ReadOnly _managerId As Guid = Guid.NewGuid()

    Public Sub New(ByVal fixture As DatabaseFixture)
        DataAccess.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, sex) VALUES (@p0, 'Ершов', 'Павел', 'Ильич', TRUE)", Nothing, _managerId)
    End Sub

    ''' <summary>
    ''' The file of the given pattern that work writes into the folder. The system's opener that the
    ''' program then hands it to (ShellExecute) is not there under Mono: its failure is let go.
    ''' </summary>
    Private Shared Function Written(ByVal folder As String, ByVal pattern As String, ByVal work As System.Action) As String
        Dim before = Directory.GetFiles(folder, pattern)
        Try
            work()
        Catch ex As System.ComponentModel.Win32Exception
        End Try
        Return Directory.GetFiles(folder, pattern).Except(before).SingleOrDefault()
    End Function

    ' The meeting page's documents beside its template groups (JsonDBFactory.GetTemplatesByGroup), each
    ' opened as AssemblyController.OpenTemplateDocument opens it (its meeting kind, then the generation
    ' form's generator over the document) for a procedure registered as ProcedureRegistrar registers
    ' it, and kept in the procedure's archive with the debtor's name.
    <Fact>
    Public Sub MeetingPageDocumentsAreGenerated()
        Dim shipped = {37L, 76L, 421L, 10170L, 10296L, 10304L}, offered As New List(Of Long)
        For Each kind In {DBCommon.ManagerProcedureType.Remuneration, DBCommon.ManagerProcedureType.RealizationOfLegal, DBCommon.ManagerProcedureType.InspectionOfRegistry}
            Dim procedureId = DBCommon.GetGuid(kind)
            Dim bo As New ProcedureRegisterBO(DBCommon.g_Connection, _managerId)
            Dim info As New CourtProcedureInfo With {.ManagerId = _managerId, .ProcedureType = procedureId, .OrderNumber = "А40-37/2026", .OrderDate = "01.03.2026",
                .Debtor = New CourtDebtorInfo With {.ShortName = "ООО Собрание " & Guid.NewGuid().ToString("N")}}
            Dim temp = bo.UpdateTempRecordsId(info, bo.CreateTempRecords(_managerId))
            info.Debtor.Id = temp.DebtorId
            info.ManProcId = temp.ManProcId
            bo.UpdateDebtorProcedure(info)
            bo.UpdateDebtorAndSaveProcedure(info, False, Guid.Empty)

            Dim page = Newtonsoft.Json.Linq.JArray.Parse(GALRIRIX.GARTARO.Model.Assembly.JsonDBFactory.GetTemplatesByGroup(procedureId, AssemblyType.CreditorAssembly))
            For Each template In page.Where(Function(t) shipped.Contains(Util.ConvertGuidToLong(New Guid(CStr(t("typeId"))))))
                Dim documentId = New Guid(CStr(template("typeId"))), actionId = New Guid(CStr(template("actionID")))
                Assert.Equal(AssemblyType.CreditorAssembly, DocumentBO.GetAssemblyTypeByDocumentGroup(documentId))
                Dim generator As New DocumentGenerator(documentId, info.ManProcId, _managerId, procedureId, temp.DebtorId, actionId, Guid.Empty, False, True)
                generator.PrepareParameters(documentId)
                Dim cache As New InternalDS()
                cache.Merge(generator.Params)
                Dim archiveId = GenerationBO.GenerateDocument(actionId, documentId, generator, Date.Today, cache.Props, False, Guid.Empty, "", False, "")
                Dim row = DataAccess.Fill(New DataTable(), "SELECT document, zipped_data FROM DocumentArchive WHERE row_id = @p0", Nothing, archiveId).Rows.Cast(Of DataRow)().Single()
                Dim content = CType(row("document"), Byte())
                If CBool(row("zipped_data")) Then content = ZippedData.Extract(content)
                Dim archived = Net.WebUtility.HtmlDecode(System.Text.Encoding.UTF8.GetString(content))
                Assert.Contains(info.Debtor.ShortName, archived)
                Assert.Contains(CStr(template("label")).Split(" "c)(0), archived)
                offered.Add(Util.ConvertGuidToLong(documentId))
            Next
        Next
        Assert.Equal(shipped, offered.Distinct().OrderBy(Function(n) n))
    End Sub

    ' 034's print of a postal register (FormsManager.PrintRegistry) on a fresh profile, with the start's
    ' set-up of the report library: it falls back to the register template shipped among the program's
    ' (r*.rtf), which it fills with the register's number, sender and letters.
    <Fact>
    Public Sub PostalRegisterIsPrintedOnAFreshProfile()
        GALRIRIX.ReportLib.DocumentFactory.TheInstance.Reset()
        GetType(StartupModule).GetMethod("InitReportLib", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, Nothing)
        Dim register As New GALRIRIX.PostRegisters.Mock.PostRegister() With {.m_Number = "37-" & Guid.NewGuid().ToString("N").Substring(0, 6),
            .m_Name = "Ершов Павел Ильич", .m_ZipCode = "170000", .m_AddressLine = "г. Тверь, ул. Мира, 1", .m_DatePrinted = New Date(2026, 3, 10)}
        Dim letter As New GALRIRIX.PostRegisters.Mock.PostRegisterItem(register) With {.m_Number = "1", .m_Note = "", .m_Name = "ПАО Банк", .m_ZipCode = "101000", .m_AddressLine = "г. Москва, ул. Тверская, 2"}
        register.m_Items.Add(letter)
        Dim forms As New GALRIRIX.PostRegisters.FormsManager()
        forms.LoadData(Settings.Instance.AXsltTemplateRoot)
        Dim printed As String
        Try
            printed = Written(Settings.Instance.TempFolder, "*.rtf", Sub() forms.PrintRegistry(register, New ArrayList(), False))
        Finally
            GALRIRIX.ReportLib.DocumentFactory.TheInstance.Reset()
        End Try
        Assert.NotNull(printed)
        ' The RTF holds the text beyond ASCII as \uN? escapes.
        Dim rtf = Function(s As String) String.Concat(s.Select(Function(c) If(AscW(c) > 127, "\u" & AscW(c) & "?", c.ToString())))
        Dim content = File.ReadAllText(printed)
        For Each expected In {register.m_Number, "Ершов Павел Ильич", "г. Тверь, ул. Мира, 1", "ПАО Банк", "101000 г. Москва, ул. Тверская, 2", "170000 г. Тверь", "10.03.2026"}
            Assert.Contains(rtf(expected), content)
        Next
    End Sub
End Class
