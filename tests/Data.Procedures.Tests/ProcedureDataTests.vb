' Checks the procedure-side data layer on a live PostgreSQL database: procedures with their joined
' names, closing, debtor categories, contacts, system values, court documents, workers,
' parameters, data-exchange settings and bank cards. The helpers NewManager, NewDeptor and
' NewProcedure are used in that order, because a procedure row needs the ids the first two return.
' Most tests start from them and then exercise one BO area. Rows that no BO creates here are
' written as raw SQL through DataAccess.Execute with @p0-style parameters. Catalogue rows added by
' a test are deleted in Finally, and every other check is keyed by fresh ids.
Imports Npgsql

''' <summary>Opens g_Connection on the local test database that scripts/db.sh prepares.</summary>
Public Class DatabaseFixture
    ''' <summary>
    ''' Opens a connection only when the shared DBCommon field has none open, so an instance created
    ''' later reuses it.
    ''' </summary>
    Public Sub New()
        If DBCommon.g_Connection Is Nothing OrElse DBCommon.g_Connection.State <> ConnectionState.Open Then
            Dim conn As New NpgsqlConnection("Host=localhost;Port=5432;Database=gartaro;Username=gartaro;Password=gartaro")
            conn.Open()
            DBCommon.g_Connection = conn
        End If
    End Sub
End Class

Public Class ProcedureDataTests
    Implements IClassFixture(Of DatabaseFixture)

    ''' <summary>
    ''' The unused parameter is what makes xUnit create the fixture, and so the connection, before
    ''' the tests.
    ''' </summary>
    Public Sub New(ByVal fixture As DatabaseFixture)
    End Sub

    ''' <summary>
    ''' Fills all three name parts, because tests read them back both as the short form with two
    ''' initials and as the full name. Returns the row's own id after Update.
    ''' </summary>
    Private Shared Function NewManager() As Guid
        Dim ds As New ManagerDS()
        Dim row = ManagerBO.NewManagerRow(ds)
        row.lastname = "Петров"
        row.firstname = "Иван"
        row.middlename = "Сергеевич"
        ds.Manager.AddManagerRow(row)
        ManagerBO.Update(ds)
        Return row.manager_id
    End Function

    ''' <summary>
    ''' The name is set after the row is added. The fixed tax number is the one the procedure
    ''' message test expects to find.
    ''' </summary>
    Private Shared Function NewDeptor(ByVal name As String) As Guid
        Dim ds As New DeptorDS()
        Dim row = DeptorBO.NewDeptorRow(ds)
        ds.Deptor.AddDeptorRow(row)
        row.name = name
        row.inn = "7701000000"
        Return DeptorBO.Create(ds)
    End Function

    ''' <summary>
    ''' The case number set here is read back as verdict_id and as the data-exchange case number.
    ''' The start date is the one the beginning foundation text prints.
    ''' </summary>
    Private Shared Function NewProcedure(ByVal managerId As Guid, ByVal deptorId As Guid, ByVal type As DBCommon.ManagerProcedureType) As Guid
        Dim ds As New ManagerProcedureDS()
        Dim row = ManagerProcedureBO.NewManagerProcedureRow(ds)
        ds.ManagerProcedure.AddManagerProcedureRow(row)
        row.manager_id = managerId
        row.deptor_id = deptorId
        row.procedure_id = DBCommon.GetGuid(type)
        row.procedure_start = New Date(2024, 3, 1)
        row.verdict_id = "А40-1/2024"
        Return ManagerProcedureBO.Create(ds)
    End Function

    <Fact>
    Public Sub ProcedureOfManagerAndDebtorIsSavedAndLoadedBackWithTheirNames()
        Dim managerId = NewManager()
        Dim deptorId = NewDeptor("ООО Ромашка")
        Dim manprocId = NewProcedure(managerId, deptorId, DBCommon.ManagerProcedureType.Konkurs)

        Dim row = ManagerProcedureBO.GetByManProcId(manprocId).ManagerProcedure(0)
        Assert.Equal("А40-1/2024", row.verdict_id)
        Assert.Equal("ООО Ромашка", row.d_name)
        ' p_shortname and m_shortname are joined in: the contest type gives its short code, and
        ' the manager gives the last name with two initials.
        Assert.Equal("КП", row.p_shortname)
        Assert.Equal("Петров И.С.", row.m_shortname)
        ' The same procedure is found from the three keys manager, procedure type and debtor.
        Assert.Equal(manprocId, ManagerProcedureBO.GetManProcID(managerId, row.procedure_id, deptorId))
        Assert.Equal(deptorId, DeptorBO.GetByManagerId(managerId, True).Deptor.Single().deptor_id)
        Assert.Equal(deptorId, DeptorBO.GetByManprocId(manprocId).Deptor(0).deptor_id)

        ' A change written back is read back; the joined names are not written.
        Dim ds = ManagerProcedureBO.GetByManProcId(manprocId)
        ds.ManagerProcedure(0).judge_name = "Иванова А.А."
        ' Update receives the set as read, with its joined columns. The judge name read back below
        ' shows that the real column was stored.
        ManagerProcedureBO.Update(ds)
        Assert.Equal("Иванова А.А.", ManagerProcedureBO.GetJudgeName(managerId, row.procedure_id, deptorId))
    End Sub

    <Fact>
    Public Sub DebtorCountsAsClosedOnlyWhenEveryProcedureIsClosed()
        Dim managerId = NewManager()
        Dim deptorId = NewDeptor("ООО Лютик")
        NewProcedure(managerId, deptorId, DBCommon.ManagerProcedureType.Nabludenie)
        NewProcedure(managerId, deptorId, DBCommon.ManagerProcedureType.Konkurs)
        Dim observation = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Nabludenie)

        ' Closing only the observation procedure leaves the contest one open. The debtor is
        ' therefore not yet closed, and the query with False returns one of the two procedures.
        ManagerProcedureBO.CloseProcedure(managerId, observation, deptorId, True)
        Assert.False(ManagerProcedureBO.CheckDeptorClosed(deptorId))
        ' The cast to IDbTransaction selects the overload that takes a transaction.
        Assert.Equal(1, ManagerProcedureBO.GetByManagerId(managerId, False, CType(Nothing, IDbTransaction)).ManagerProcedure.Count)

        ManagerProcedureBO.CloseProcedure(managerId, DBCommon.GetGuid(DBCommon.ManagerProcedureType.Konkurs), deptorId, True)
        ' Only after both of the debtor's procedures are closed does CheckDeptorClosed answer
        ' True.
        Assert.True(ManagerProcedureBO.CheckDeptorClosed(deptorId))
    End Sub

    <Fact>
    Public Sub DebtorIsPhysicalOnlyWithACitizensProcedure()
        Dim managerId = NewManager()
        Dim citizen = NewDeptor("Сидоров Петр Петрович")
        Dim company = NewDeptor("ООО Василек")
        ' Apart from the name, the procedure type is the only setup difference between the two
        ' debtors.
        NewProcedure(managerId, citizen, DBCommon.ManagerProcedureType.RI)
        NewProcedure(managerId, company, DBCommon.ManagerProcedureType.Konkurs)

        Assert.True(DeptorBO.IsPhysical(DeptorBO.GetById(citizen).Deptor(0)))
        Assert.False(DeptorBO.IsPhysical(DeptorBO.GetById(company).Deptor(0)))
    End Sub

    <Fact>
    Public Sub ContactIsFoundByNameIgnoringCaseButNotWhenExcluded()
        Dim ds As New ContactDS()
        Dim row = ContactBO.NewContactRow(ds)
        ds.Contact.AddContactRow(row)
        Dim name = "Банк " & Guid.NewGuid().ToString("N")
        row.type_id = DBCommon.GetGuid(DBCommon.ContactType.Bank)
        row.lastname = name
        row.inn = "7707083893"
        Dim id = ContactBO.Create(ds)

        ' Searching with the name upper-cased still finds the contact, and Guid.Empty excludes no
        ' contact.
        Dim found = ContactBO.ExistsByName(name.ToUpper(), Guid.Empty)
        Assert.Equal(id, found.Contact.Single().contact_id)
        Assert.Equal(name, found.Contact(0).ContactFullName)
        Assert.Equal("Банк, финансово-кредитное учреждение", found.Contact(0).ContactTypeName)
        ' Passing the contact's own id as the excluded one hides it from the search.
        Assert.Empty(ContactBO.ExistsByName(name, id).Contact)
        ' The name is 5 characters of prefix followed by 32 hex digits. Substring(10, 12) takes
        ' characters 10 to 21, which lie inside the random part, and that fragment is enough to
        ' find the contact.
        Assert.Contains(ContactBO.FindContactByString(name.Substring(10, 12), True).Contact, Function(c) c.contact_id = id)

        ContactBO.Delete(id)
        Assert.Empty(ContactBO.GetById(id).Contact)
    End Sub

    <Fact>
    Public Sub SystemValueIsReplacedNotAddedTwice()
        SystemBO.SetSystemTableValue("TESTVALUE", "1")
        ' Writing the same key twice keeps a single value, the last one.
        SystemBO.SetSystemTableValue("TESTVALUE", "2")
        Assert.Equal("2", SystemBO.GetSystemTableValue("TESTVALUE"))
        ' A key that was never set reads as Nothing rather than failing.
        Assert.Null(SystemBO.GetSystemTableValue("NO SUCH VALUE"))
    End Sub

    <Fact>
    Public Sub OnlyAProcedureTypeTheUserMadeIsCustom()
        Dim id = Guid.NewGuid()
        Dim sale = DBCommon.GetGuid(DBCommon.ManagerProcedureType.RI)
        ' A user-made type is inserted as a child of the RI type with custom set to TRUE. Finally
        ' deletes it, so ProcedureList is left as it was.
        DataAccess.Execute("INSERT INTO ProcedureList (procedure_id, parent_id, name, custom) VALUES (@p0, @p1, @p2, TRUE)", Nothing, id, sale, "Реализация (своя)")
        Try
            Assert.True(DBCommon.IsProcedureCustom(id))
            Assert.False(DBCommon.IsProcedureCustom(sale))
        Finally
            DataAccess.Execute("DELETE FROM ProcedureList WHERE procedure_id = @p0", Nothing, id)
        End Try
    End Sub

    ''' <summary>
    ''' A contact of the court type, whose name appears in declined form in the foundation texts
    ''' below.
    ''' </summary>
    Private Shared Function NewCourt() As Guid
        Dim ds As New ContactDS()
        Dim row = ContactBO.NewContactRow(ds)
        ds.Contact.AddContactRow(row)
        row.type_id = DBCommon.GetGuid(DBCommon.ContactType.Court)
        row.lastname = "Арбитражный суд города Москвы"
        Return ContactBO.Create(ds)
    End Function

    <Fact>
    Public Sub FoundationNamesTheActOfTheCourtThatBeganOrAppointed()
        Dim managerId = NewManager()
        Dim manprocId = NewProcedure(managerId, NewDeptor("ООО Клевер"), DBCommon.ManagerProcedureType.Konkurs)
        Dim ds = ManagerProcedureBO.GetByManProcId(manprocId)
        Dim row = ds.ManagerProcedure(0)
        row.contact_id = NewCourt()
        row.beginFoundation = False
        row.appointFoundation = False
        row.assigned_manager_date = New Date(2024, 3, 15)
        ManagerProcedureBO.Update(ds)

        Dim begin As New Text.StringBuilder()
        ' The third argument selects the beginning text, dated by procedure_start, or the
        ' appointment text, dated by assigned_manager_date. Both texts name the court from
        ' contact_id and the case from verdict_id.
        ManagerProcedureBO.GetFoundation(row, begin, True)
        Assert.Equal("Решение Арбитражного суда города Москвы от 01.03.2024 по делу № А40-1/2024", begin.ToString())
        Dim appointed As New Text.StringBuilder()
        ManagerProcedureBO.GetFoundation(row, appointed, False)
        Assert.Equal("Определение Арбитражного суда города Москвы от 15.03.2024 по делу № А40-1/2024", appointed.ToString())
        ' The message carries the debtor name and tax number set by the helpers.
        Assert.Contains("решил признать ООО Клевер (ИНН 7701000000", ManagerProcedureBO.GetProcedureMessage(row, False))
    End Sub

    <Fact>
    Public Sub CurrentMeetingIsSetInTheColumnOfItsKind()
        Dim managerId = NewManager()
        Dim deptorId = NewDeptor("ООО Мак")
        Dim manprocId = NewProcedure(managerId, deptorId, DBCommon.ManagerProcedureType.Konkurs)
        Dim assemblyId = Guid.NewGuid()
        ' The committee type writes the id into comm_assembly_id and leaves the general
        ' assembly_id column null.
        ManagerProcedureBO.SetCurrentAssemblyIdByType(managerId, DBCommon.GetGuid(DBCommon.ManagerProcedureType.Konkurs), deptorId, assemblyId, AssemblyType.CommitteeCreditor)

        Dim row = ManagerProcedureBO.GetByManProcId(manprocId).ManagerProcedure(0)
        Assert.Equal(assemblyId, row.comm_assembly_id)
        Assert.True(row.Isassembly_idNull())
    End Sub

    <Fact>
    Public Sub BuilderCategoryMovesTheThirdQueueToTheFourthAndBack()
        Dim managerId = NewManager()
        Dim deptorId = NewDeptor("ООО Стройка")
        Dim manprocId = NewProcedure(managerId, deptorId, DBCommon.ManagerProcedureType.Konkurs)
        Dim registryId = Guid.NewGuid()
        ' A creditor registry row in queue 3 is inserted directly, so the category change has a
        ' row to move.
        DataAccess.Execute("INSERT INTO CreditorRegistry (registry_id, manproc_id, queue) VALUES (@p0, @p1, 3)", Nothing, registryId, manprocId)
        ' The lambda runs the query on each call, so every assertion sees the value stored after
        ' the latest change.
        Dim queue = Function() CInt(DataAccess.ExecuteScalar("SELECT queue FROM CreditorRegistry WHERE registry_id = @p0", Nothing, registryId))

        ' The builder category moves queue 3 to 4, and setting the category empty moves it back to
        ' 3.
        DeptorBO.SetCategoryBuilder(deptorId)
        Assert.True(DeptorBO.IsBuilder(deptorId))
        Assert.Equal(4, queue())
        Assert.True(DeptorBO.IsBuilderEmpty(deptorId))

        DeptorBO.SetCategoryEmpty(deptorId)
        Assert.False(DeptorBO.IsBuilder(deptorId))
        Assert.Equal(3, queue())
    End Sub

    <Fact>
    Public Sub CascadeDeleteRemovesWhatHangsOnTheProcedure()
        Dim managerId = NewManager()
        Dim deptorId = NewDeptor("ООО Тюльпан")
        Dim manprocId = NewProcedure(managerId, deptorId, DBCommon.ManagerProcedureType.Nabludenie)
        Dim team As New ManagerProcedureTeamDS()
        Dim member = ManagerProcedureTeamBO.NewManagerProcedureTeamRow(team)
        member.manproc_id = manprocId
        member.amount = 150000D
        team.ManagerProcedureTeam.AddManagerProcedureTeamRow(member)
        ManagerProcedureTeamBO.Create(team)
        ' The stored 150000 comes back as "150,00", that is, in thousands with two decimals and a
        ' comma separator.
        Assert.Equal("150,00", ManagerProcedureTeamBO.SafeGetContractAmount(ManagerProcedureTeamBO.GetAll(manprocId).ManagerProcedureTeam(0), True))

        ' CascadeDelete is addressed by the three keys and removes the procedure's team rows along
        ' with the procedure itself.
        ManagerProcedureBO.CascadeDelete(managerId, DBCommon.GetGuid(DBCommon.ManagerProcedureType.Nabludenie), deptorId, Nothing)
        Assert.Empty(ManagerProcedureBO.GetByManProcId(manprocId).ManagerProcedure)
        Assert.Empty(ManagerProcedureTeamBO.GetAll(manprocId).ManagerProcedureTeam)
    End Sub

    <Fact>
    Public Sub ManagersContactTakesHisNamesAndAddressForLetters()
        Dim ds = ManagerBO.GetById(NewManager())
        ds.Manager(0).a_index = "101000"
        ds.Manager(0).a_city = "Москва"
        ds.Manager(0).a_address = "ул. Мясницкая, д. 1"
        ManagerBO.Update(ds)

        ' The contact takes the manager's full name, and its postal address is index, city and
        ' street joined by comma and space.
        Dim id = ContactBO.CreateContactOnBasisManager(ds.Manager(0))
        Assert.Equal("Петров Иван Сергеевич", ContactBO.GetContactName(id, True, False))
        Assert.Equal("101000, Москва, ул. Мясницкая, д. 1", ContactBO.GetContactPostAddress(id))
    End Sub

    ' A court document kept in the file storage is found by its day and follows the procedure's
    ' folder when the procedure moves to another manager.
    <Fact>
    Public Sub CourtDocumentFollowsTheProcedureFolder()
        Dim manProcId = Guid.NewGuid()
        Dim root = GALRIRIX.GARTARO.Common.Settings.Instance.AFMRoot
        Dim source = IO.Path.Combine(root, "Петров", "ООО Должник"), target = IO.Path.Combine(root, "Иванов", "ООО Должник")
        ' FilePath is stored relative to the storage root by cutting the root off, which
        ' IsPathRooted confirms below.
        Dim doc As New GARTARO.Domain.CourtDocInfo With {.ManProcId = manProcId, .InFileStorage = True, .Name = "Определение",
            .FilePath = IO.Path.Combine(source, "Определения суда", "акт.pdf").Replace(root, ""), .PublishDate = New Date(2024, 2, 5, 10, 30, 0)}
        doc.Id = CourtDocumentsBO.Create(doc)

        ' Matching is by calendar day, so the time in PublishDate does not matter and the next day
        ' finds nothing.
        Assert.Equal(doc.Id, CourtDocumentsBO.GetCourtDocByDateAndManProcId(New Date(2024, 2, 5), manProcId).Id)
        Assert.Null(CourtDocumentsBO.GetCourtDocByDateAndManProcId(New Date(2024, 2, 6), manProcId))
        Assert.False(CourtDocumentsBO.IsPathRooted(doc.FilePath))

        ' Moving from the source folder to the target folder rewrites the stored relative path.
        ' AddFMRootToRelativePath puts the root back in front so it can be compared with a full
        ' path.
        CourtDocumentsBO.ChangeManagerFolderOfFileStorageDocuments(manProcId, source, target)
        Dim moved = CourtDocumentsBO.GetCourtDocumentsInfoById(doc.Id)
        Assert.Equal(IO.Path.Combine(target, "Определения суда", "акт.pdf"), CourtDocumentsBO.AddFMRootToRelativePath(moved.FilePath))
        Assert.Equal(1, CourtDocumentsBO.GetCountByManprocId(manProcId))

        CourtDocumentsBO.DeleteById(doc.Id)
        Assert.Empty(CourtDocumentsBO.GetCourtDocList(manProcId, False))
    End Sub

    ' A worker imported with his name gets a contact of his own and is read back by it; one
    ' dismissed before a date no longer counts at that date.
    <Fact>
    Public Sub WorkerIsSavedWithHisContactAndCountedUntilDismissed()
        Dim deptorId = NewDeptor("ООО Завод")
        Dim ds As New WorkerDS()
        For Each name In {"Сидоров", "Кузнецов"}
            Dim row = ds.Worker.NewWorkerRow()
            row.worker_id = Guid.NewGuid()
            row.deptor_id = deptorId
            row.lastname = name
            row.firstname = "Пётр"
            ' fired is derived from the name, so only the second worker is dismissed, on a date
            ' that lies between the two dates queried below.
            row.fired = name = "Кузнецов"
            If row.fired Then row.date_fired = New Date(2024, 2, 1)
            ds.Worker.AddWorkerRow(row)
        Next
        WorkerBO.Create(ds)

        Assert.Equal(2, WorkerBO.GetByDeptorId(deptorId).Worker.Count)
        ' The name comes back as last name then first name.
        Assert.Equal("Сидоров Пётр", WorkerBO.GetWorkerName(ds.Worker(0).worker_id))
        ' At the later date the dismissed worker is left out. At the earlier date, before the
        ' dismissal, both workers count.
        Dim working = WorkerBO.GetWorkerByDateDeptorId(deptorId, New Date(2024, 3, 1))
        Assert.Equal("Сидоров", Assert.Single(working.Worker).lastname)
        Assert.Equal(2, WorkerBO.GetWorkerByDateDeptorId(deptorId, New Date(2024, 1, 1)).Worker.Count)
    End Sub

    ' A document's template takes the parameters its filter names, from the catalogue.
    <Fact>
    Public Sub ParametersNamedByTheFilterAreTakenFromTheCatalogue()
        Dim ds As New ParamsDS()
        Dim ids As New List(Of Guid)
        For Each name In {"debtor.name", "debtor.inn", "manager.name"}
            Dim row = ds.Params.NewParamsRow()
            row.param_id = Guid.NewGuid()
            row.name = name
            ' datasource and dataname are the two halves of the dotted name.
            row.datasource = name.Split("."c)(0)
            row.dataname = name.Split("."c)(1)
            ds.Params.AddParamsRow(row)
            ids.Add(row.param_id)
        Next
        DataAccess.Update(ds.Params)
        Dim documentId = Guid.NewGuid()

        ' The condition compares param_id with each Guid in braces; the doubled braces are
        ' String.Format escapes for single ones. It picks the first and third parameters.
        Dim found = ParamBO.GetBySetQuery(documentId, String.Format("param_id = '{{{0}}}' OR param_id = '{{{1}}}'", ids(0), ids(2)))

        Assert.Equal({"debtor.name", "manager.name"}, found.Params.Select(Function(p) p.name).ToArray())
        ' Every returned row carries the document id that was passed in.
        Assert.All(found.Params, Sub(p) Assert.Equal(documentId, p.document_id))
        Assert.Equal("debtor", ParamBO.GetByParamId(ids(1)).Params(0).datasource)
    End Sub

    ' A procedure hands nothing on until its settings are saved; the manager's consent is kept once.
    <Fact>
    Public Sub ExchangeSettingsOfAProcedureAreOffUntilSaved()
        Dim managerId = NewManager()
        Dim manProcId = NewProcedure(managerId, NewDeptor("ООО Обмен"), DBCommon.ManagerProcedureType.Bankruptcy)

        ' Before any save, the procedure is listed with data-mart use off and its case number
        ' taken from verdict_id, and no procedure counts as exchanging.
        Dim ds = DataExchangeBO.GetProcedureListByManagerId(managerId, Nothing)
        Dim row = Assert.Single(ds.DataExchange)
        Assert.False(row.is_use_data_mart)
        Assert.Equal("А40-1/2024", row._case_number)
        Assert.Equal(0, DataExchangeBO.GetProceduresWithDataExchangeByManager(managerId, Nothing).DataExchange.Count)

        row.is_use_data_mart = True
        ' Saving the set with the flag on makes the procedure count for the manager.
        DataExchangeBO.UpdateManagerProcedure(ds)
        Assert.True(DataExchangeBO.GetByManprocId(manProcId).DataExchange(0).is_use_data_mart)
        Assert.Equal(1, DataExchangeBO.GetProceduresWithDataExchangeByManager(managerId, Nothing).DataExchange.Count)

        ManagerDataExchangeBO.UpdateIsAcceptDatamart(managerId, False)
        ' The second call overwrites the first, so one row holding True remains.
        ManagerDataExchangeBO.UpdateIsAcceptDatamart(managerId, True)
        Assert.True(Assert.Single(ManagerDataExchangeBO.GetByManagerId(managerId).ManagerDataExchange).is_accept_data_mart)
    End Sub

    ' The debtor's cards are found by the account they are on.
    <Fact>
    Public Sub BankCardsAreFoundByTheirAccount()
        Dim debtorId = NewDeptor("Иванов Иван")
        Dim ds As New DebtorBankCardDS()
        For Each account In {"40817810000000000001", "40817810000000000002"}
            Dim card = DebtorBankCardBO.NewDebtorBankCardRow(ds)
            card.debtor_id = debtorId
            card.account_num = account
            ' Each card number ends with its account's last digit, so a found card shows which
            ' account it came from.
            card.card_num = "2200 0000 0000 000" & account.Last()
            ds.DebtorBankCard.AddDebtorBankCardRow(card)
        Next
        DebtorBankCardBO.Create(ds)

        Dim found = DebtorBankCardBO.GetByAccountNumber("40817810000000000002", debtorId)
        Assert.Equal("2200 0000 0000 0002", Assert.Single(found.DebtorBankCard).card_num)
        ' One number is returned for each of the debtor's two cards.
        Assert.Equal(2, DebtorBankCardBO.GetCardNums(debtorId).Count)
    End Sub

End Class
