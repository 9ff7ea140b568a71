''' <summary>The procedure list, the debtor's links, the subsidiary liability data, the letterhead and the service tables.</summary>
Public Class ProcedureListsTests
    Implements IClassFixture(Of DatabaseFixture)

    ''' <summary>
    ''' The parameter is unused. Taking it makes xUnit build the shared class fixture before any
    ''' test here runs.
    ''' </summary>
    Public Sub New(ByVal fixture As DatabaseFixture)
    End Sub

    ''' <summary>
    ''' Saves a manager that has only a last name and returns the id read from the row after Update
    ''' has written it.
    ''' </summary>
    Private Shared Function NewManager() As Guid
        Dim ds As New ManagerDS()
        Dim row = ManagerBO.NewManagerRow(ds)
        row.lastname = "Кузнецов"
        ds.Manager.AddManagerRow(row)
        ManagerBO.Update(ds)
        Return row.manager_id
    End Function

    ''' <summary>
    ''' Creates the debtor first, because the procedure row needs the id that DeptorBO.Create
    ''' returns. The new procedure is then read back by its id, so the caller gets the stored row
    ''' rather than the unsaved one.
    ''' </summary>
    Private Shared Function NewProcedure(ByVal managerId As Guid, ByVal deptorName As String, ByVal type As DBCommon.ManagerProcedureType) As ManagerProcedureDS.ManagerProcedureRow
        Dim deptors As New DeptorDS()
        deptors.Deptor.AddDeptorRow(DeptorBO.NewDeptorRow(deptors))
        ' The row just added is the last one in the table, so indexing Count - 1 gives it its name
        ' before DeptorBO.Create saves it.
        deptors.Deptor(deptors.Deptor.Count - 1).name = deptorName
        Dim ds As New ManagerProcedureDS()
        Dim row = ManagerProcedureBO.NewManagerProcedureRow(ds)
        ds.ManagerProcedure.AddManagerProcedureRow(row)
        row.manager_id = managerId
        row.deptor_id = DeptorBO.Create(deptors)
        row.procedure_id = DBCommon.GetGuid(type)
        row.procedure_start = New Date(2024, 3, 1)
        ' ManagerProcedureBO.Create returns the new manproc id, and GetByManProcId turns it back
        ' into a fresh single-row table.
        Return ManagerProcedureBO.GetByManProcId(ManagerProcedureBO.Create(ds)).ManagerProcedure(0)
    End Function

    <Fact>
    Public Sub ListOfProceduresShowsTheClosedOnlyWhenAsked()
        Dim managerId = NewManager()
        ' Both procedures belong to a new manager, so the list for that manager can hold only
        ' these two.
        Dim open = NewProcedure(managerId, "ООО Клевер", DBCommon.ManagerProcedureType.Konkurs)
        Dim closed = NewProcedure(managerId, "ООО Мак", DBCommon.ManagerProcedureType.Nabludenie)
        ' The closed procedure is found by its type and debtor, both taken from the re-read row.
        ManagerProcedureBO.CloseProcedure(managerId, closed.procedure_id, closed.deptor_id, True)

        ' With False the closed procedure is left out. Single() then fails unless exactly the open
        ' one remains.
        Dim shown = ViewManagerProcedureListBO.GetManagerProcedureListByManager(False, managerId).ViewManagerProcedureList
        Assert.Equal(open.manproc_id, shown.Single().manproc_id)
        Assert.Equal("ООО Клевер", shown(0).d_name)
        ' The type name is resolved from procedure_id through ProcedureBO. The next assert pins
        ' that name to the fixed Konkurs text.
        Assert.Equal(ProcedureBO.GetProcedureName(open.procedure_id), shown(0).procedure_type_name)
        Assert.Equal("Конкурсное производство", shown(0).procedure_type_name)
        ' With True the closed procedure is listed too, so the count for this fresh manager is 2.
        Assert.Equal(2, ViewManagerProcedureListBO.GetManagerProcedureListByManager(True, managerId).ViewManagerProcedureList.Count)
    End Sub

    ' Linking twice keeps one link; the contact types tell the bank and the tax office.
    <Fact>
    Public Sub DebtorLinksAreKeptOnceAndContactTypesTellBankAndTaxOffice()
        ' None of these ids has a row behind it. The link calls are expected to accept bare ids.
        Dim deptorId = Guid.NewGuid(), contactId = Guid.NewGuid(), managerId = Guid.NewGuid()
        DeptorContactsBO.Insert(deptorId, contactId)
        ' The second insert of the same pair must not add a row. The COUNT below expects 1.
        DeptorContactsBO.Insert(deptorId, contactId)
        ' PostgreSQL returns COUNT(*) as a 64-bit integer, hence the comparison with 1L after
        ' CLng.
        Assert.Equal(1L, CLng(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM DeptorContacts WHERE deptor_id = @p0", Nothing, deptorId)))

        Assert.False(ManagerDeptorBO.IsExist(managerId, deptorId))
        ManagerDeptorBO.Create(managerId, deptorId)
        ' Creating the same manager–debtor link again must not throw. Only its existence is
        ' checked afterwards.
        ManagerDeptorBO.Create(managerId, deptorId)
        Assert.True(ManagerDeptorBO.IsExist(managerId, deptorId))

        ' The Bank contact type row carries the bank flag set and the tax flag clear.
        Assert.True(ContactTypeBO.GetById(DBCommon.GetGuid(DBCommon.ContactType.Bank)).ContactType(0).bank)
        Assert.False(ContactTypeBO.GetById(DBCommon.GetGuid(DBCommon.ContactType.Bank)).ContactType(0).tax)
    End Sub

    ' The controlling person, the violation and the prosecution that ties them come back by the
    ' procedure, numbered on from the largest id; the person goes to the request page by its columns.
    <Fact>
    Public Sub SubsidiaryDataIsSavedWithItsLinksAndNumberedOn()
        ' A random procedure id with no procedure row. Every record below is read back by it.
        Dim manprocId = Guid.NewGuid()
        Dim persons As New ControlPersonDS()
        Dim person = persons.ControlPerson.NewControlPersonRow()
        ' Ids are integers assigned by the caller as the current largest plus one. If GetLastId
        ' returns 41, the person gets 42, and GetLastId is later expected to return 42.
        person.control_person_id = ControlPersonBO.GetLastId() + 1
        person.manproc_id = manprocId
        persons.ControlPerson.AddControlPersonRow(person)
        ControlPersonBO.AddControlPerson(persons)
        Dim violations As New ViolationDS()
        Dim violation = violations.Violation.NewViolationRow()
        violation.violation_id = ViolationBO.GetLastId() + 1
        violation.manproc_id = manprocId
        violations.Violation.AddViolationRow(violation)
        ViolationBO.AddViolation(violations)
        Dim prosecutions As New ProsecutionDS()
        Dim prosecution = prosecutions.Prosecution.NewProsecutionRow()
        prosecution.prosecution_id = ProsecutionBO.GetLastId() + 1
        prosecution.manproc_id = manprocId
        ' The prosecution points at the person through that person's integer id.
        prosecution.control_person_id = person.control_person_id
        prosecutions.Prosecution.AddProsecutionRow(prosecution)
        ProsecutionBO.AddProsecution(prosecutions)
        ' A separate link row pairs the prosecution with the violation. AddProsecutionViolation
        ' stores it apart from both.
        Dim links As New ProsecutionViolationDS()
        Dim link = links.ProsecutionViolation.NewProsecutionViolationRow()
        link.prosecution_id = prosecution.prosecution_id
        link.violation_id = violation.violation_id
        links.ProsecutionViolation.AddProsecutionViolationRow(link)
        ProsecutionBO.AddProsecutionViolation(links)

        Assert.Equal(person.control_person_id, ControlPersonBO.GetLastId())
        ' The procedure id is new, so each query by it must return exactly one row.
        Assert.Equal(violation.violation_id, ViolationBO.GetAllByManprocId(manprocId).Violation.Single().violation_id)
        Assert.Equal(person.control_person_id, ProsecutionBO.GetAllProsecutions(manprocId).Prosecution.Single().control_person_id)
        Assert.Equal(violation.violation_id, ProsecutionBO.GetViolationsByProsecutionId(prosecution.prosecution_id).ProsecutionViolation.Single().violation_id)
        ' GetControlPersonInfo yields one dictionary per person, keyed by column name. The id is
        ' converted with CInt before it is compared.
        Dim info = CType(ControlPersonBO.GetControlPersonInfo(manprocId).Cast(Of Object)().Single(), Dictionary(Of String, Object))
        Assert.Equal(person.control_person_id, CInt(info("control_person_id")))
    End Sub

    ' The letterhead is written once per manager and changed in place; there is no text without
    ' its header document.
    <Fact>
    Public Sub LetterheadIsChangedInPlace()
        ' A fresh manager id, so GetByID can find only the header written here.
        Dim managerId = Guid.NewGuid()
        HeaderBO.Insert(managerId, Guid.Empty, "logo.png", False, 100, 60, 30, New Byte() {1, 2, 3})
        ' Update passes Nothing for the logo bytes, and the stored logo is then expected to be
        ' NULL rather than the earlier bytes.
        HeaderBO.Update(managerId, Guid.Empty, "", True, 80, 60, 30, Nothing)
        ' Single() checks that Update changed the one header row and did not add a second.
        Dim header = HeaderBO.GetByID(managerId).Header.Single()
        Assert.True(header.dont_use_logo)
        Assert.Equal(80, header.logo_zoom)
        Assert.True(header.IsNull("logo"))

        Dim data As New HeaderBO.GetManagerData With {.ProcedureTitle = "Конкурсный управляющий", .ManagerName = "Кузнецов К.К.", .ManagerPhone = " ", .DeptorINN = "ИНН 7701000000"}
        ' A random document id has no header document, so the result is empty whatever manager
        ' data is passed.
        Assert.Equal("", HeaderBO.GetTableByDocumentId(Guid.NewGuid(), data))
    End Sub

    ' The exchange log names the user who ran it; the news, the sessions and the role's rights are read from the server.
    <Fact>
    Public Sub ServiceTablesAreReadBack()
        Dim users As New UserDS()
        Dim user = users.User.NewUserRow()
        user.user_id = Guid.NewGuid()
        user.login = "exchange_" & Guid.NewGuid().ToString("N")
        users.User.AddUserRow(user)
        ' The user is saved first because the log entry refers to that user's id.
        UserBO.Update(users)
        Dim log As New DataExchangeLogDS()
        Dim entry = log.DataExchangeLog.NewDataExchangeLogRow()
        entry.data_exchange_log_id = Guid.NewGuid()
        entry.user_id = user.user_id
        entry.start_date = Date.Now
        log.DataExchangeLog.AddDataExchangeLogRow(entry)
        DataExchangeLogBO.Insert(log, Nothing)
        ' GetAll fills _username from the user's login. The entry is picked by its id since the
        ' shared database may hold other log rows.
        Assert.Equal(user.login, DataExchangeLogBO.GetAll().DataExchangeLog.Single(Function(r) r.data_exchange_log_id = entry.data_exchange_log_id)._username)

        Dim newsId = Guid.NewGuid()
        ' The news row is written with raw SQL so that only the read through NewsBO is under test.
        DataAccess.Execute("INSERT INTO News (news_id, title) VALUES (@p0, 'Обновление')", Nothing, newsId)
        Assert.Equal("Обновление", NewsBO.GetById(newsId).News.Single().title)

        ' The active user list is read from the server's sessions. An entry with this prefix is
        ' expected while the test connection is open.
        Assert.Contains(LegacyBO.GetActiveUserList(), Function(s) s.StartsWith("gartaro@"))
        Assert.True(PGPermissionsBO.IsSuperuser(DBCommon.g_Connection, "postgres", Nothing))
        ' A role that does not exist gives False instead of an error.
        Assert.False(PGPermissionsBO.IsSuperuser(DBCommon.g_Connection, "no_such_role", Nothing))
    End Sub

End Class
