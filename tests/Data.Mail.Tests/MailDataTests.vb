' Exercises the mail and document data layer against a live PostgreSQL database through the
' business-object classes: outgoing, incoming and order letters, archived documents, action
' statuses, group templates and the correspondence folder. Each test builds its own manager,
' debtor and procedure through NewProcedure, writes rows through the BO Create or Insert calls,
' and reads them back through the query methods. Every call relies on the shared connection that
' DatabaseFixture sets before the first test runs. Tests keep their data apart through fresh Guids
' and distinct debtor names. Only a catalogue row or a temporary folder is removed, in a Finally
' block.
Imports Npgsql

''' <summary>Opens g_Connection on the local test database that scripts/db.sh prepares.</summary>
Public Class DatabaseFixture
    ''' <summary>
    ''' Reuses a connection that is already open and opens a new one only when the shared DBCommon
    ''' field is Nothing or not open. The field then stays set for the rest of the run.
    ''' </summary>
    Public Sub New()
        If DBCommon.g_Connection Is Nothing OrElse DBCommon.g_Connection.State <> ConnectionState.Open Then
            Dim conn As New NpgsqlConnection("Host=localhost;Port=5432;Database=gartaro;Username=gartaro;Password=gartaro")
            conn.Open()
            DBCommon.g_Connection = conn
        End If
    End Sub
End Class

''' <summary>
''' Counts and numbers asserted here, such as letter numbers 1 and 2 or a count of 2, hold only
''' because each test writes to a procedure that it created itself and no other test touches.
''' </summary>
Public Class MailDataTests
    Implements IClassFixture(Of DatabaseFixture)

    ''' <summary>
    ''' The fixture argument is never used. Declaring it is what makes xUnit build DatabaseFixture,
    ''' and so open the connection, before the class's tests run.
    ''' </summary>
    Public Sub New(ByVal fixture As DatabaseFixture)
    End Sub

    ' A manager's procedure of the given type for a new debtor, started on 1 March 2024.
    Private Shared Function NewProcedure(ByVal deptorName As String, Optional ByVal type As DBCommon.ManagerProcedureType = DBCommon.ManagerProcedureType.Nabludenie) As ManagerProcedureDS.ManagerProcedureRow
        Dim managers As New ManagerDS()
        Dim manager = ManagerBO.NewManagerRow(managers)
        manager.lastname = "Петров"
        manager.firstname = "Иван"
        managers.Manager.AddManagerRow(manager)
        ManagerBO.Update(managers)
        Dim deptors As New DeptorDS()
        Dim deptor = DeptorBO.NewDeptorRow(deptors)
        deptors.Deptor.AddDeptorRow(deptor)
        deptor.name = deptorName
        Dim deptorId = DeptorBO.Create(deptors)
        Dim ds As New ManagerProcedureDS()
        Dim row = ManagerProcedureBO.NewManagerProcedureRow(ds)
        ds.ManagerProcedure.AddManagerProcedureRow(row)
        row.manager_id = manager.manager_id
        row.deptor_id = deptorId
        row.procedure_id = DBCommon.GetGuid(type)
        row.procedure_start = New Date(2024, 3, 1)
        Return ManagerProcedureBO.GetByManProcId(ManagerProcedureBO.Create(ds)).ManagerProcedure(0)
    End Function

    ''' <summary>
    ''' Takes the next number before the row is saved. Two calls in a row therefore get consecutive
    ''' numbers only because Create stores the first letter before the second number is drawn.
    ''' </summary>
    Private Shared Function NewLetterOut(ByVal manProcId As Guid, ByVal name As String) As MailOutDS.MailOutRow
        Dim ds As New MailOutDS()
        Dim row = MailOutBO.NewMailOutRow(ds)
        row.manproc_id = manProcId
        row.mail_number = MailOutBO.GetNextMailNumber(manProcId, Nothing)
        row.document_name = name
        row.send_date = Date.Today
        ds.MailOut.AddMailOutRow(row)
        MailOutBO.Create(ds)
        Return row
    End Function

    <Fact>
    Public Sub OutgoingLettersAreNumberedAndListedByProcedure()
        Dim manProcId = NewProcedure("ООО «Почта»").manproc_id
        Dim first = NewLetterOut(manProcId, "Запрос в ФНС")
        Dim second = NewLetterOut(manProcId, "Запрос в банк")

        Dim listed = MailOutBO.GetByManProcId(manProcId).MailOut
        ' The numbers are string columns, sorted before comparing so that the listing order does
        ' not matter. With numbers up to 2, string order and numeric order agree.
        Assert.Equal({"1", "2"}, listed.Select(Function(r) r.mail_number).OrderBy(Function(n) n).ToArray())
        Assert.Equal(2L, MailOutBO.GetCountMail(manProcId))
        ' Reads by the second letter's id to show that GetById picks that row and not the first.
        Assert.Equal("Запрос в банк", MailOutBO.GetById(second.mail_id).MailOut(0).document_name)
    End Sub

    <Fact>
    Public Sub AnsweredLetterLeavesTheUnansweredListAndShowsItsReply()
        Dim manProcId = NewProcedure("ООО «Ответ»").manproc_id
        Dim request = NewLetterOut(manProcId, "Запрос")
        Dim other = NewLetterOut(manProcId, "Уведомление")
        Dim mail As New MailDS()
        Dim answer = MailInBO.NewMailInRow(mail)
        answer.manproc_id = manProcId
        answer.mail_number = MailInBO.GetNextMailInNumber(manProcId, Nothing)
        answer.receipt_date = Date.Today
        ' reply_id links the incoming answer to the first outgoing letter. This link is the only
        ' difference between the two letters in the unanswered query below.
        answer.reply_id = request.mail_id
        mail.MailIn.AddMailInRow(answer)
        MailInBO.Create(mail)

        ' Both letters were sent today, after the date passed here. The expected result therefore
        ' differs from the full list only by the answered request.
        Dim unanswered = MailOutBO.GetWithoutReplyByManProcIdAndSendDate(manProcId, Date.Today.AddMonths(-1)).MailOut
        Assert.Equal({other.mail_id}, unanswered.Select(Function(r) r.mail_id).ToArray())
        Dim incoming = MailInBO.GetByManProcId(manProcId)
        ' SetReplyForMailIn fills _reply on rows that are already loaded. The assertion reads the
        ' answered request's number from the same set it was given, here "1".
        MailInBO.SetReplyForMailIn(manProcId, incoming)
        Assert.Equal(request.mail_number, incoming.MailIn(0)._reply)
        ' The answered request is listed for the debtor's report with its type (none given: unknown).
        Dim answered = MailInBO.GetWithReplyWithRequestType(manProcId).Single()
        Assert.Equal("Запрос", answered.Title)
        Assert.Equal(GALRIRIX.GARTARO.Domain.FA.PhysBanruptcyDoc.RequestItemModel.UnknownType, answered.RequestType)
    End Sub

    <Fact>
    Public Sub OrderIsFoundByItsDocumentOnlyAmongOrders()
        Dim manProcId = NewProcedure("ООО «Приказ»").manproc_id
        Dim sourceId = Guid.NewGuid()
        Dim ds As New MailOrderDS()
        Dim row = MailOrderBO.NewMailOrderRow(ds)
        row.manproc_id = manProcId
        ' GetNextMailNumber returns a Long here, while mail_number holds a string.
        row.mail_number = MailOrderBO.GetNextMailNumber(manProcId).ToString()
        row.original_document_id = sourceId
        ds.MailOrder.AddMailOrderRow(row)

        ' Create returns the id of the saved order, which is the id the new row already carried.
        Assert.Equal(row.mail_id, MailOrderBO.Create(ds))
        Assert.Equal(row.mail_id, MailOrderBO.FindDocument(sourceId))
        ' The same source document is not found among the other documents. A miss answers
        ' Guid.Empty.
        Assert.Equal(Guid.Empty, MailOtherBO.FindDocument(sourceId))
        ' After one saved order the next order number is 2, while numbering of other documents for
        ' the same procedure still starts at 1. Each kind therefore numbers on its own.
        Assert.Equal(2L, MailOrderBO.GetNextMailNumber(manProcId))
        Assert.Equal(1L, MailOtherBO.GetNextMailNumber(manProcId))
    End Sub

    <Fact>
    Public Sub ArchivedDocumentIsFoundRenamedAndDeleted()
        Dim manProcId = NewProcedure("ООО «Архив»").manproc_id
        Dim actionId = Guid.NewGuid()
        Dim content = {CByte(1), CByte(2), CByte(3)}
        ' Insert returns the new row's id, which is used for Rename, Delete and the lookups below.
        ' actionId, together with the procedure, is the key that GetListByKeys filters on.
        Dim rowId = DocumentArchiveBO.Insert(manProcId, actionId, Guid.NewGuid(), Date.Now, Date.Now, "Отчёт", 0, content, {CByte(60)}, True)

        DocumentArchiveBO.Rename(rowId, "Отчёт управляющего")
        Dim found = DocumentArchiveBO.GetListByKeys(manProcId, actionId).DocumentArchive.Single()
        Assert.Equal(content, found.document)
        Assert.Equal("Отчёт управляющего", found.document_name)
        ' d_name is not passed to Insert. It is read back as the debtor name of the procedure,
        ' which is why the test needs a saved procedure and not a random Guid.
        Assert.Equal("ООО «Архив»", found.d_name)
        DocumentArchiveBO.Delete(rowId)
        ' After Delete, the lookup by id yields an empty table rather than an error.
        Assert.Equal(0, DocumentArchiveBO.GetByID(rowId).DocumentArchive.Count)
    End Sub

    <Fact>
    Public Sub PlannedActionIsDoneAndKeepsItsDeadline()
        Dim procedure = NewProcedure("ООО «План»", DBCommon.ManagerProcedureType.CONCURSE)
        Dim actionId = Guid.NewGuid()
        ' Adds a catalogue action for the procedure type with a deadline of 10 days counted from
        ' procedure_start. The deadline text asserted below is built from these columns.
        DataAccess.Execute("INSERT INTO ActionList (action_id, procedure_id, name, priority, deadline_days, deadline_base) VALUES (@p0, @p1, @p2, 1, 10, 'procedure_start')",
                           Nothing, actionId, procedure.procedure_id, "Опубликовать сообщение")
        ' The Finally removes the catalogue row even when an assertion fails.
        Try
            ' Statuses are created first, so that ChangeToDoneAction has a row of this procedure
            ' and action to mark.
            ActionStatusBO.InsertActionStatuses(Nothing, ActionBO.GetById(actionId), procedure.manproc_id)
            ActionStatusBO.ChangeToDoneAction(procedure.manproc_id, actionId, True, New Date(2024, 3, 5))

            Dim status = ActionStatusBO.GetByID(procedure.manproc_id, actionId).ActionStatus.Single()
            Assert.True(status.done_action)
            Assert.Equal(New Date(2024, 3, 5), status.done_date)
            Dim view = ViewMngProcActionBO.GetOneById(procedure.manager_id, procedure.procedure_id, procedure.deptor_id, actionId).ViewMngProcAction.Single()
            Dim description As String = Nothing
            ' The procedure started on day 1 of its month, and adding 10 days gives day 11. The
            ' description comes back through the ByRef argument and names the day count and the
            ' base column as stored.
            Assert.Equal("11.03.2024", ViewMngProcActionBO.GetActionDeadline(view, procedure, description))
            Assert.Equal("10 дн. от даты procedure_start", description)
        Finally
            ActionBO.Delete(actionId)
        End Try
    End Sub

    <Fact>
    Public Sub TemplatesOfAGroupComeOncePerDocument()
        Dim procedureId = Guid.NewGuid()
        Dim documentId = Guid.NewGuid()
        ' The converted value is used both as the group of the inserted document and as the group
        ' queried below.
        Dim groupId = GALRIRIX.GARTARO.Common.Util.ConvertLongToGuid(14)
        DataAccess.Execute("INSERT INTO Document (document_id, name, extend) VALUES (@p0, 'Бюллетень', 'word')", Nothing, documentId)
        DataAccess.Execute("INSERT INTO DocumentGroupValues (document_id, documentgroup_id) VALUES (@p0, @p1)", Nothing, documentId, groupId)
        ' One document is tied to two actions of the same procedure, so the group query returns it
        ' twice.
        For Each actionId In {Guid.NewGuid(), Guid.NewGuid()}
            DataAccess.Execute("INSERT INTO ActionDocument (procedure_id, action_id, document_id) VALUES (@p0, @p1, @p2)", Nothing, procedureId, actionId, documentId)
        Next

        Dim templates = DocumentGroupValuesBO.GetTemplatesByGroupID(procedureId, groupId)
        Assert.Equal(2, templates.DocumentGroupValues.Count)
        ' Works on the set in place and leaves one row per document.
        DocumentGroupValuesBO.RemoveDuplicateDocuments(templates, False)
        Assert.Equal("Бюллетень", templates.DocumentGroupValues.Single().documentname)
        Assert.Equal(GALRIRIX.GARTARO.Data.BO.AssemblyType.BuilderAssembly, DocumentBO.GetAssemblyTypeByDocumentGroup(documentId))
    End Sub

    <Fact>
    Public Sub CorrespondenceFolderLiesInTheProcedureFolderOfTheManager()
        ' Points AFMRoot at a fresh temporary folder, so that the created directory can be checked
        ' and the whole tree removed in Finally.
        GALRIRIX.GARTARO.Common.Settings.Instance.AFMRoot = Path.Combine(Path.GetTempPath(), "gartaro-files-" & Guid.NewGuid().ToString("N"))
        ' The debtor name carries quotes and a slash. The expected path below shows the quotes
        ' dropped and the slash turned into a dash.
        Dim procedure = NewProcedure("ООО ""Папка/1""")
        Try
            Dim folder = FileStorageBO.CreateCorespondenceFolder(procedure.manproc_id, Nothing)
            Assert.True(Directory.Exists(folder))
            ' Expected path: the root, then the manager folder from the last name and first
            ' initial, then the debtor's cleaned name with the bracketed suffix for this procedure
            ' type, then the correspondence folder.
            Assert.Equal(Path.Combine(GALRIRIX.GARTARO.Common.Settings.Instance.AFMRoot, "Документы Петров И", "ООО Папка-1 (Н)", "Корреспонденция"), folder)
        Finally
            Directory.Delete(GALRIRIX.GARTARO.Common.Settings.Instance.AFMRoot, True)
        End Try
    End Sub

End Class
