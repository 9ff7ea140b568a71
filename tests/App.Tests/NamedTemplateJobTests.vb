Imports System.IO
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Model.Assembly
Imports GALRIRIX.GARTARO.Reports
Imports GALRIRIX.GARTARO.Reports.BO

' The documents the code names by id (090_documents.sql, 004's Templates), each generated through
' its generator as the program calls it: the meeting's bulletin package (209), the manager's report on
' the debtor's funds (186, 444) with its footer (341), the meeting notices (10515-10524).
Public Class NamedTemplateJobTests
    Implements IClassFixture(Of DatabaseFixture)

    Private ReadOnly _managerId As Guid = Guid.NewGuid()
    Private ReadOnly _userId As Guid = Guid.NewGuid()

    Public Sub New(ByVal fixture As DatabaseFixture)
        DataAccess.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, sex) VALUES (@p0, 'Журавлёв', 'Пётр', 'Ильич', TRUE)", Nothing, _managerId)
        DataAccess.Execute("INSERT INTO UserList (user_id, login, accesslevel) VALUES (@p0, @p1, 1)", Nothing, _userId, "doc-" & _userId.ToString("N"))
        GartaroState.Manager_ID = _managerId
        GartaroState.CurrentUser = New GARTARO.Domain.User With {.Id = _userId}
    End Sub

    ''' <summary>A procedure of the given kind for a new debtor; its manproc_id and the debtor's id.</summary>
    Private Function NewProcedure(ByVal kind As DBCommon.ManagerProcedureType, ByRef deptorId As Guid) As Guid
        Dim manProcId = Guid.NewGuid()
        deptorId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO Deptor (deptor_id, name, sex) VALUES (@p0, @p1, 0)", Nothing, deptorId, "ООО Должник " & deptorId.ToString("N"))
        DataAccess.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, deptor_id, procedure_id, closed) VALUES (@p0, @p1, @p2, @p3, FALSE)",
                           Nothing, manProcId, _managerId, deptorId, DBCommon.GetGuid(kind))
        Return manProcId
    End Function

    ''' <summary>A meeting as the meetings page sends it, with the given agenda questions (JSON objects).</summary>
    Private Shared Function NewMeeting(ByVal manProcId As Guid, ByVal assemblyId As Guid, ByVal questions As String) As AssemblyAdapter
        Return New AssemblyAdapter With {.ManProcId = manProcId, .Type = AssemblyType.CreditorAssembly, .Json =
            "{""idСобрания"":""" & assemblyId.ToString() & """,""видСобрания"":""очное"",""датаСобрания"":""2026-03-10T10:00:00""," &
            """началоОзнакомленияСМатериалами"":""2026-03-01T09:00:00"",""окончаниеОзнакомленияСМатериалами"":""2026-03-09T18:00:00""," &
            """началоРегистрации"":""2026-03-10T09:00:00"",""окончаниеРегистрации"":""2026-03-10T09:55:00""," &
            """статусСобрания"":{""собраниеПроведено"":false,""собраниеНеСостоялось"":false},""адресСобрания"":{""полныйАдрес"":""г. Тверь, ул. Мира, 1""}," &
            """участники"":{""кредиторы"":[],""представители"":[],""СРО"":{},""иные"":[]}," &
            """вопросы"":{""дополнительныеВопросы"":[],""заявки"":[],""основныеВопросы"":[" & questions & "]}}"}
    End Function

    Private Shared Function Archived(ByVal archiveId As Guid) As String
        Dim row = DataAccess.Fill(New DataTable(), "SELECT document, zipped_data FROM DocumentArchive WHERE row_id = @p0", Nothing, archiveId).Rows.Cast(Of DataRow)().Single()
        Dim content = CType(row("document"), Byte())
        If CBool(row("zipped_data")) Then content = ZippedData.Extract(content)
        Return Net.WebUtility.HtmlDecode(Text.Encoding.UTF8.GetString(content))
    End Function

    ' "Печать пакета бюллетеней" of the meeting page (AssemblyController.PrintBallotPackage opens the
    ' generation form on document 209; for a chosen creditor its GenerateForAgenda gathers a bulletin
    ' of each agenda item and GenerateSingleDocument joins them into one document): the package holds
    ' the creditor and each question on the agenda, not the one left off it.
    <Fact>
    Public Sub BulletinPackageHoldsTheCreditorsBulletinForEachAgendaItem()
        Dim deptorId As Guid
        Dim manProcId = NewProcedure(DBCommon.ManagerProcedureType.ПроцедураБанкротства, deptorId)
        Dim procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ПроцедураБанкротства)
        Dim creditorId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO Contact (contact_id, lastname) VALUES (@p0, @p1)", Nothing, creditorId, "ПАО Кредитор " & creditorId.ToString("N"))
        Dim assemblyId = Guid.NewGuid()
        Dim meeting = NewMeeting(manProcId, assemblyId,
            "{""номерВсписке"":""1"",""названиеВопроса"":""Отчет конкурсного управляющего"",""типБюллетеня"":""бюллетень1Простой"",""статусВопроса"":"""",""типРасчетаГолосов"":"""",""учетГолосовЗалогКредиторов"":false,""формулировкаРешения"":"""",""формулировкаОтвета"":[],""принятоеРешение"":"""",""включенВповестку"":true}," &
            "{""номерВсписке"":""2"",""названиеВопроса"":""Выбор реестродержателя"",""типБюллетеня"":""бюллетень2СВариантамиРешений"",""статусВопроса"":"""",""типРасчетаГолосов"":"""",""учетГолосовЗалогКредиторов"":false,""формулировкаРешения"":"""",""формулировкаОтвета"":[],""принятоеРешение"":"""",""включенВповестку"":true}," &
            "{""номерВсписке"":""3"",""названиеВопроса"":""Снятый вопрос"",""типБюллетеня"":""бюллетень1Простой"",""статусВопроса"":"""",""типРасчетаГолосов"":"""",""учетГолосовЗалогКредиторов"":false,""формулировкаРешения"":"""",""формулировкаОтвета"":[],""принятоеРешение"":"""",""включенВповестку"":false}")
        meeting.CreateToDB()
        ManagerProcedureBO.SetCurrentAssemblyIdByType(_managerId, procedureId, deptorId, assemblyId, AssemblyType.CreditorAssembly)

        ' The form's parameters: its generator over document 209.
        Dim templateId = Util.ConvertLongToGuid(209)
        Dim actionId = Guid.NewGuid()
        Dim form As New DocumentGenerator(templateId, manProcId, _managerId, procedureId, deptorId, actionId, Util.ConvertLongToGuid(1), False, False)
        form.PrepareParameters(templateId)
        Dim cache As New InternalDS()
        cache.Merge(form.Params)

        Dim agenda = New AssemblyAdapter(AssemblyBO.GetCurrentAssemblyWithoutType(manProcId).assembly_id).GetAgendaItems()
        Dim documents As New ArrayList, generators As New ArrayList, params As New ArrayList
        GenerationBO.GenerateParamsForBulletins(manProcId, _managerId, procedureId, deptorId, actionId, agenda.ToList(), cache.Copy(),
                                                New ArrayList From {creditorId}, documents, generators, params, New Dictionary(Of Guid, List(Of String)), True, Nothing)
        Assert.Equal({"Бюллетень для голосования", "Бюллетень с вариантами решений"}, documents.Cast(Of Guid)().Select(Function(id) DocumentBO.GetNameById(id)))
        ' An error box of the generation would wait for a click: the test's timer closes it, and the
        ' package is then missing.
        Dim archiveId As Guid
        ProcedureJobTests.ClosingWindows(Sub() archiveId = GenerationBO.GenerateMoreInSingleDocument(manProcId, _managerId, procedureId, actionId, templateId, documents, deptorId, generators, Date.Today, params, False, Util.ConvertLongToGuid(1)))

        Dim content = Archived(archiveId)
        Assert.Contains("ПАО Кредитор " & creditorId.ToString("N"), content)
        Assert.Contains("Вопрос 1: Отчет конкурсного управляющего", content)
        Assert.Contains("Вопрос 2: Выбор реестродержателя", content)
        Assert.DoesNotContain("Снятый вопрос", content)
        Assert.Equal(templateId, CType(DataAccess.ExecuteScalar("SELECT document_id FROM DocumentArchive WHERE row_id = @p0", Nothing, archiveId), Guid))
    End Sub

    ' "Отчет по использованию ДС" (ManagerFinReportForm through its ProcedureDocumentHandler): the
    ' procedure's kind picks the document (444 in a bankruptcy, 186 in an observation, which is
    ' numbered and gets its footer 341); the report holds the debtor and the date chosen.
    <Fact>
    Public Sub ManagersReportOnFundsIsGeneratedForEachProcedureKind()
        ' The test begins behind the login's licence check, with a trial (no key is made): the
        ' handler reads the trial flag the login leaves.
        StartupModule.PendingConfig = New LicenseInfo("Журавлёв", "Ильич", "Пётр", "Журавлёв Пётр Ильич", Date.Today, False, 0, Date.Today, "", "")
        Try
            For Each kind In {(DBCommon.ManagerProcedureType.ПроцедураБанкротства, 444L), (DBCommon.ManagerProcedureType.Наблюдение, 186L)}
                Dim deptorId As Guid
                Dim manProcId = NewProcedure(kind.Item1, deptorId)
                Dim handler As New ProcedureDocumentHandler(manProcId, _userId, Nothing)
                Dim generator = handler.CreateGenerator(New Date(2026, 5, 20))
                Assert.Equal(Util.ConvertLongToGuid(kind.Item2), generator.DocumentID)
                handler.GenerateAndOpenDocument(generator, False, False, False)

                Dim archiveId = CType(DataAccess.ExecuteScalar("SELECT row_id FROM DocumentArchive WHERE manproc_id = @p0 AND document_id = @p1", Nothing, manProcId, generator.DocumentID), Guid)
                Dim content = Archived(archiveId)
                Assert.Contains("ООО Должник " & deptorId.ToString("N"), content)
                Assert.Contains(Util.GetDate(New Date(2026, 5, 20), Util.DateFormat.LongDate), content)
            Next
        Finally
            StartupModule.PendingConfig = Nothing
        End Try
    End Sub

    ' "Опубликовать сообщение о собрании" (AssemblyController.PublishAssemblyNotice opens the
    ' generation form on the notice of the procedure's kind and meeting form) and the manager's
    ' reports of each procedure kind (the report preview's letters take their names): each is made
    ' through its DocumentGenerator, as the generation form makes an action's document, and
    ' archived with the debtor's name (report 50 is numbered and gets its footer).
    <Fact>
    Public Sub MeetingNoticesAndManagersReportsAreGenerated()
        Dim deptorId As Guid
        Dim manProcId = NewProcedure(DBCommon.ManagerProcedureType.ПроцедураБанкротства, deptorId)
        Dim procedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ПроцедураБанкротства)
        Dim actionId = Guid.NewGuid()
        For Each id In Enumerable.Range(10515, 10).Select(Function(n) CLng(n)).Concat({50L, 461L, 435L, 436L})
            Dim documentId = Util.ConvertLongToGuid(id)
            Dim generator As New DocumentGenerator(documentId, manProcId, _managerId, procedureId, deptorId, actionId, Util.ConvertLongToGuid(1), False, False)
            generator.PrepareParameters(documentId)
            Dim cache As New InternalDS()
            cache.Merge(generator.Params)
            Dim archiveId = GenerationBO.GenerateDocument(actionId, documentId, generator, Date.Today, cache.Props, False, Util.ConvertLongToGuid(1), "", False, "")
            Dim content = Archived(archiveId)
            Assert.Contains(If(id > 10000, "Сообщение о проведении собрания кредиторов", "Отчет арбитражного управляющего"), content)
            Assert.Contains("ООО Должник " & deptorId.ToString("N"), content)
        Next
    End Sub

    ''' <summary>The page a report of ReportBO leaves in the temp folder (reports\NAME.xslt over its XML).</summary>
    Private Shared Function Printed(ByVal report As String, ByVal extension As String) As String
        Dim page = Directory.GetFiles(Settings.Instance.TempFolder, report & "_*." & extension).OrderBy(Function(f) File.GetLastWriteTimeUtc(f)).LastOrDefault()
        Assert.NotNull(page)
        Return Net.WebUtility.HtmlDecode(File.ReadAllText(page))
    End Function

    ' The cards' and lists' "Печать" (ReportBO over Templates/reports): the debtor's, the creditor's
    ' and the contact's cards, the debtors' and procedures' lists and the meetings' calendar each
    ' print the record they were given.
    <Fact>
    Public Sub CardsAndListsPrintTheirRecords()
        Dim deptorId As Guid
        Dim manProcId = NewProcedure(DBCommon.ManagerProcedureType.ПроцедураБанкротства, deptorId)
        Dim debtor = "ООО Должник " & deptorId.ToString("N")
        Dim contactId = Guid.NewGuid()
        Dim creditor = "ПАО Кредитор " & contactId.ToString("N")
        DataAccess.Execute("INSERT INTO Contact (contact_id, lastname, inn) VALUES (@p0, @p1, '7701000001')", Nothing, contactId, creditor)
        NewMeeting(manProcId, Guid.NewGuid(), "").CreateToDB()
        Dim reports As New Dictionary(Of String, Action) From {
            {"Deptor", Sub() ReportBO.PrintDeptor(deptorId)},
            {"Creditor", Sub() ReportBO.PrintCreditor(contactId)},
            {"Contact", Sub() ReportBO.PrintContact(contactId)},
            {"AssemblyList", Sub() ReportBO.ManagerAssemblyPrint(_managerId, True)}}
        For Each report In reports
            ProcedureJobTests.ClosingWindows(report.Value)
            Assert.Contains(If(report.Key = "Deptor" OrElse report.Key = "AssemblyList", debtor, creditor), Printed(report.Key, "html"))
        Next
        ProcedureJobTests.ClosingWindows(Sub() ReportBO.PrintDeptorList(DeptorBO.GetById(deptorId, Nothing)))
        Assert.Contains(debtor, Printed("DeptorList", "xls"))
        ProcedureJobTests.ClosingWindows(Sub() ReportBO.PrintManagerProcedureList(ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure.ToList()))
        Assert.Contains(debtor, Printed("ManagerProcedureList", "xls"))
    End Sub

End Class
