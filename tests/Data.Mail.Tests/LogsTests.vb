' Tests the users' change log end to end. LogsController collects entries for rows of different
' tables and writes them in one SaveLogsToDB call. LogsBO counts and pages those entries through
' UserActionLogFilter, which combines procedure name, author, section, event text and sort order.
' Each test creates its own procedure and filters by its name, so entries from other tests do not
' count.
Imports GARTARO.Domain

''' <summary>The log of the users' changes: LogsController writes the entries of a screen, LogsBO reads them through the log screen's filter.</summary>
Public Class LogsTests
    Implements IClassFixture(Of DatabaseFixture)

    Public Sub New(ByVal fixture As DatabaseFixture)
    End Sub

    ' A procedure of a debtor named uniquely, so that the filter by procedure sees only this test's entries.
    Private Shared Function NewProcedure(ByVal deptorName As String) As Guid
        Dim deptors As New DeptorDS()
        Dim deptor = DeptorBO.NewDeptorRow(deptors)
        deptors.Deptor.AddDeptorRow(deptor)
        deptor.name = deptorName
        Dim deptorId = DeptorBO.Create(deptors)
        Dim ds As New ManagerProcedureDS()
        Dim row = ManagerProcedureBO.NewManagerProcedureRow(ds)
        ds.ManagerProcedure.AddManagerProcedureRow(row)
        row.deptor_id = deptorId
        ' The log shows this procedure by the debtor's name followed by Н, which is the name the
        ' filters below use.
        row.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Nabludenie)
        Return ManagerProcedureBO.Create(ds)
    End Function

    <Fact>
    Public Sub EntriesAreWrittenWithTheirSectionAndFoundByTheScreensFilter()
        Dim deptorName = "ООО «Журнал " & Guid.NewGuid().ToString("N").Substring(0, 8) & "»"
        Dim manProcId = NewProcedure(deptorName)
        Dim userId = Guid.NewGuid()
        Dim login = "log" & userId.ToString("N").Substring(0, 8)
        ' A UserList row gives the random user id a login, so the author filter and _user_name can
        ' resolve it.
        DataAccess.Execute("INSERT INTO UserList (user_id, login) VALUES (@p0, @p1)", Nothing, userId, login)

        Dim letters As New MailOutDS()
        Dim letter = MailOutBO.NewMailOutRow(letters)
        letter.manproc_id = manProcId
        letters.MailOut.AddMailOutRow(letter)
        Dim claims As New CreditorRegistryDS()
        Dim claim = claims.CreditorClaim.NewCreditorClaimRow()
        claim.claim_id = Guid.NewGuid()
        claims.CreditorClaim.AddCreditorClaimRow(claim)

        Dim logs As New LogsController()
        ' The entry's section follows from the logged row and flags. The MailOut row is found
        ' under Делопроизводство, and the claim row logged with True, False is found under Реестр
        ' кредиторов.
        logs.AddLogsToRow(letter, "Создана запись ", "Запрос в ФНС", userId, manProcId)
        logs.AddLogsToRow(claim, "Удалена запись требования", "Требование кредитора", userId, manProcId, True, False)
        logs.AddLogsToRow(claim, "Изменена запись", "Требование по дому", userId, manProcId, False, True)
        ' Entries wait in the controller until SaveLogsToDB writes all three.
        logs.SaveLogsToDB(Nothing)

        Dim filter As New UserActionLogFilter With {.ProcedureName = deptorName & " Н", .AuthorUsername = login}
        Assert.Equal(3, LogsBO.GetLogRowsCount(filter))

        filter.NameSection = "Реестр кредиторов"
        ' The event filter matches part of the stored text: Удалена запись finds Удалена запись
        ' требования, and Создана запись finds the entry saved with a trailing space.
        filter.ActEvent = "Удалена запись"
        Dim found = LogsBO.GetLogsByPage(1, 10, filter).Logs.Single()
        Assert.Equal("Удалена запись требования", found.act_event)
        Assert.Equal(claim.claim_id, found.id_record)
        ' name_table and id_record come from the logged row: its table's name and its key.
        Assert.Equal("CreditorClaim", found.name_table)
        Assert.Equal(login, found._user_name)
        Assert.Equal(deptorName & " Н", found._procedure_name)

        filter.NameSection = "Делопроизводство"
        filter.ActEvent = "Создана запись"
        Assert.Equal(letter.mail_id, LogsBO.GetLogsByPage(1, 10, filter).Logs.Single().id_record)
    End Sub

    <Fact>
    Public Sub PagesFollowTheChosenOrder()
        Dim deptorName = "ООО «Страницы " & Guid.NewGuid().ToString("N").Substring(0, 8) & "»"
        Dim manProcId = NewProcedure(deptorName)
        Dim letters As New MailOutDS()
        Dim letter = MailOutBO.NewMailOutRow(letters)
        letters.MailOut.AddMailOutRow(letter)
        Dim logs As New LogsController()
        For Each note In {"б", "в", "а"}
            ' Each entry gets a new user id with no login. The filter below has no author, so all
            ' three entries count.
            logs.AddLogsToRow(letter, "Изменена запись", note, Guid.NewGuid(), manProcId)
        Next
        logs.SaveLogsToDB(Nothing)

        Dim filter As New UserActionLogFilter With {.ProcedureName = deptorName & " Н", .SortBy = UserActionLogSortBy.Описание, .IsSortAscending = True}
        ' Sorted ascending by description, the entries read а, б, в. Page 1 of size 2 holds а and
        ' б and page 2 holds в, so pages are numbered from 1.
        Assert.Equal({"а", "б"}, LogsBO.GetLogsByPage(1, 2, filter).Logs.Select(Function(r) r.description).ToArray())
        Assert.Equal({"в"}, LogsBO.GetLogsByPage(2, 2, filter).Logs.Select(Function(r) r.description).ToArray())
    End Sub

End Class
