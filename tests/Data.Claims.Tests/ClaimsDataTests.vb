' Runs the claims business objects against a PostgreSQL database through the shared
' DBCommon.g_Connection, which ClaimsDatabaseFixture opens once and leaves open for every test
' class that takes it. ClaimsDataTests enters data the way the application does, through the
' New...Row, GetNext... numbering and Create calls of the BO classes, and then reads it back
' through totals, lists and per-date queries. EnterClaim reuses a creditor's registry line for the
' same queue and part, so several claims of one creditor share one line, and Pay records payments
' as claim history rows. Each test works under its own random procedure id, so the sums and counts
' it checks come from its own rows.
Imports Npgsql

''' <summary>Opens g_Connection on the local test database that scripts/db.sh prepares.</summary>
Public Class ClaimsDatabaseFixture
    Public Sub New()
        ' A new connection is made only when none is set or the one set is not open, so test
        ' classes sharing the fixture reuse one connection.
        If DBCommon.g_Connection Is Nothing OrElse DBCommon.g_Connection.State <> ConnectionState.Open Then
            Dim conn As New NpgsqlConnection("Host=localhost;Port=5432;Database=gartaro;Username=gartaro;Password=gartaro")
            conn.Open()
            ' The connection is assigned only after Open succeeds, so a failed open leaves
            ' g_Connection as it was.
            DBCommon.g_Connection = conn
        End If
    End Sub
End Class

Public Class ClaimsDataTests
    Implements IClassFixture(Of ClaimsDatabaseFixture)

    ''' <summary>
    ''' A new id for each test instance keeps every inserted row and every total scoped to this
    ''' test.
    ''' </summary>
    Private ReadOnly _manProcId As Guid = Guid.NewGuid()

    Public Sub New(ByVal fixture As ClaimsDatabaseFixture)
    End Sub

    Private Shared Function NewCreditor(ByVal name As String) As Guid
        Dim ds As New ContactDS()
        Dim row = ContactBO.NewContactRow(ds)
        ds.Contact.AddContactRow(row)
        ' The name is set after the row is added; row still refers to the same row in the table,
        ' so Create saves it with the name.
        row.shortname = name
        Return ContactBO.Create(ds)
    End Function

    ' A creditor's claim entered the way the claim form does it: a registry line, then the claim.
    Private Function EnterClaim(ByVal contactId As Guid, ByVal queue As Byte, ByVal part As Byte, ByVal sum As Decimal, ByVal dateIn As Date) As Guid
        Dim ds As New CreditorRegistryDS()
        ' Loads any existing line of this creditor in this queue and part into ds; an empty table
        ' means this is the creditor's first claim there.
        CreditorRegistryBO.GetByCreditor(_manProcId, queue, part, contactId, ds, False, Nothing)
        Dim registryId As Guid
        If ds.CreditorRegistry.Count = 0 Then
            Dim line = CreditorRegistryBO.NewCreditorRegistryRow(ds)
            line.manproc_id = _manProcId
            line.contact_id = contactId
            line.queue = queue
            line.part = part
            ' creditor_no and number_line come from the procedure's next free numbers, as the
            ' claim form assigns them.
            line.creditor_no = CreditorRegistryBO.GetNextCreditorNumber(_manProcId, contactId, Nothing)
            line.number_line = CreditorRegistryBO.GetNextNumberLine(_manProcId, queue, part, Guid.Empty, Nothing)
            ds.CreditorRegistry.AddCreditorRegistryRow(line)
            ' The new row already carries its registry_id, so the claim can point at it before
            ' anything is saved.
            registryId = line.registry_id
        Else
            ' Later claims of the same creditor, queue and part reuse the first line, which is why
            ' the first test finds one line holding 1000 + 500.
            registryId = ds.CreditorRegistry(0).registry_id
        End If
        Dim claim = CreditorClaimBO.NewCreditorClaimRow(ds)
        claim.registry_id = registryId
        claim.manproc_id = _manProcId
        ' claim_no is numbered by procedure and queue, number_line by queue and part.
        claim.claim_no = CreditorClaimBO.GetNextNumber(_manProcId, Guid.Empty, queue, Nothing)
        claim.number_line = CreditorClaimBO.GetNextNumberLine(_manProcId, queue, part, Guid.Empty, Nothing)
        claim.claim_sum = sum
        claim.include = True
        claim.date_in = dateIn
        ds.CreditorClaim.AddCreditorClaimRow(claim)
        ' Create saves the claim and any new registry line added to ds; the first test finds that
        ' line in the database afterwards.
        CreditorClaimBO.Create(ds, "", Nothing)
        Return claim.claim_id
    End Function

    Private Shared Sub Pay(ByVal claimId As Guid, ByVal sum As Decimal, ByVal datePaid As Date)
        Dim ds As New CreditorRegistryDS()
        Dim hist = CreditorClaimHistoryBO.NewCreditorClaimHistoryRow(ds)
        hist.claim_id = claimId
        hist.sum_paid = sum
        hist.date_paid = datePaid
        ' The history line number is taken for the payment date and claim before the row is added.
        hist.number_line = CreditorClaimHistoryBO.GetNextNumberLineAndExclude(datePaid, claimId, Nothing)
        ds.CreditorClaimHistory.AddCreditorClaimHistoryRow(hist)
        ' The payment lives only as a history row; the claim's paid and unpaid sums are read back
        ' from these rows.
        CreditorClaimHistoryBO.Create(ds)
    End Sub

    ' A claim entered into the registry and paid in part comes back with its creditor, its paid
    ' and unpaid sums, and counts in the registry's totals from its date of inclusion on.
    <Fact>
    Public Sub ClaimEnteredAndPaidIsSummedBack()
        Dim creditor = NewCreditor("ООО Кредитор")
        Dim claimId = EnterClaim(creditor, 3, 1, 1000D, New Date(2024, 4, 1))
        EnterClaim(creditor, 3, 1, 500D, New Date(2024, 6, 1))
        Pay(claimId, 250D, New Date(2024, 5, 1))

        Dim claim = CreditorClaimBO.GetById(claimId)
        Assert.Equal("ООО Кредитор", claim.CreditorClaim(0)._name)
        Assert.Equal(250D, claim.CreditorClaim(0)._sum_paid)
        ' 1000 claimed − 250 paid = 750.
        Assert.Equal(750D, claim.CreditorClaim(0)._sum_rest)
        Assert.Equal(1, claim.CreditorRegistry.Count)
        ' The first claim entered in a fresh procedure gets claim_no 1.
        Assert.Equal(1L, claim.CreditorClaim(0).claim_no)

        ' Between the two inclusion dates only the first claim counts (1000); after both, 1000 +
        ' 500 = 1500.
        Assert.Equal(1000D, CreditorClaimBO.GetTotalClaimSum(_manProcId, New Date(2024, 5, 15)))
        Assert.Equal(1500D, CreditorClaimBO.GetTotalClaimSum(_manProcId, New Date(2024, 7, 1)))
        Assert.Equal(2, CreditorClaimBO.GetListByQueue(_manProcId, 3, 1, New Date(2024, 7, 1)).CreditorClaim.Count)
        Assert.Equal(250D, CreditorClaimHistoryBO.GetTotalSumPaidByDateAndPartIncluded(_manProcId, 3, New Date(2024, 7, 1)))
        Assert.Equal(1, CreditorRegistryBO.GetIncludedCreditorCountByDate(_manProcId, New Date(2024, 7, 1)))
        Dim line = CreditorRegistryBO.GetAllByManProcId(_manProcId).CreditorRegistry.Single()
        Assert.Equal(1500D, line._claim_sum)
        ' The shared line sums both claims, 1500, and its rest is 1500 − 250 paid = 1250.
        Assert.Equal(1250D, line._sum_rest)
    End Sub

    ' Saving with an archive keeps the old version apart; the current lists show only the new one.
    <Fact>
    Public Sub ClaimChangedWithArchiveKeepsOldVersion()
        Dim claimId = EnterClaim(NewCreditor("Банк"), 3, 1, 100D, New Date(2024, 4, 1))
        Dim original = CreditorClaimBO.GetById(claimId)
        ' Loaded twice, so one copy stays unchanged as the original while the other is edited;
        ' Update takes both rows.
        Dim edited = CreditorClaimBO.GetById(claimId)
        edited.CreditorClaim(0).claim_sum = 300D
        CreditorClaimBO.Update(edited.CreditorClaim(0), original.CreditorClaim(0), True, edited, Nothing, False)

        Assert.Equal(300D, CreditorClaimBO.GetAllByManProcId(_manProcId).CreditorClaim.Single().claim_sum)
        ' Passing True also returns archived versions; without it only the current version comes
        ' back.
        Dim all = CreditorClaimBO.GetAllByManProcId(_manProcId, True).CreditorClaim
        Dim archived = all.Single(Function(c) c.is_archive)
        Assert.Equal(100D, archived.claim_sum)
        ' The current version's prev_id points at the archived copy, which links the two versions.
        Assert.Equal(archived.claim_id, all.Single(Function(c) Not c.is_archive).prev_id)
    End Sub

    ' A paid claim is deleted only when forced, and then with all its versions and history.
    <Fact>
    Public Sub PaidClaimIsDeletedOnlyWhenForced()
        Dim claimId = EnterClaim(NewCreditor("ИП Сидоров"), 2, 0, 100D, New Date(2024, 4, 1))
        Pay(claimId, 10D, New Date(2024, 4, 2))
        ' Delete takes a list of claim rows, copied here from the loaded set.
        Dim rows As New List(Of CreditorRegistryDS.CreditorClaimRow)(CreditorClaimBO.GetById(claimId).CreditorClaim)

        ' Unforced, the delete of a claim with a payment returns False and the claim stays.
        Assert.False(CreditorClaimBO.Delete(rows, False))
        Assert.Equal(1, CreditorClaimBO.GetById(claimId).CreditorClaim.Count)
        Assert.True(CreditorClaimBO.Delete(rows, True))
        Assert.Equal(0, CreditorClaimBO.GetById(claimId).CreditorClaim.Count)
        ' Date.MaxValue reads history up to any date, so zero means the payment row went with the
        ' claim.
        Assert.Equal(0, CreditorClaimHistoryBO.GetListByClaimID(claimId, Date.MaxValue).CreditorClaimHistory.Count)
    End Sub

    ' A meeting with its agenda (in json) and its registered representatives is saved and read
    ' back; the current meeting of a kind is the latest one.
    <Fact>
    Public Sub MeetingWithAgendaAndRepresentativesIsSavedAndRead()
        Dim ds As New AssemblyDS()
        Dim first = AssemblyBO.NewAssemblyDatesRow(ds)
        first.manproc_id = _manProcId
        first.type = AssemblyType.CreditorAssembly
        first.assembly_date = New Date(2024, 5, 10, 11, 0, 0)
        first.done = True
        ds.Assembly.AddAssemblyRow(first)
        Dim second = AssemblyBO.NewAssemblyDatesRow(ds)
        second.manproc_id = _manProcId
        second.type = AssemblyType.CreditorAssembly
        second.assembly_date = New Date(2024, 8, 20, 11, 0, 0)
        second.done = False
        ' Only the later meeting carries an agenda, stored as raw JSON text.
        second.json = "{""вопросы"":{""основныеВопросы"":[{""названиеВопроса"":""Отчёт управляющего""}]}}"
        ds.Assembly.AddAssemblyRow(second)
        AssemblyBO.Create(ds)

        Dim reps As New AssemblyRepresentativeDS()
        Dim rep = AssemblyRepresentativeBO.NewAssemblyRepresentativeRow(reps)
        rep.manproc_id = _manProcId
        rep.name = "Представитель работников"
        rep.status = StatusRepr.Representative
        reps.AssemblyRepresentative.AddAssemblyRepresentativeRow(rep)
        AssemblyRepresentativeBO.Create(reps)

        Dim current = AssemblyBO.GetCurrentAssembly(_manProcId, AssemblyType.KREDIT)
        ' The later, not-held meeting is returned as current rather than the earlier held one.
        Assert.Equal(second.assembly_id, current.assembly_id)
        Assert.Contains("Отчёт управляющего", current.json)
        ' GetFirstDoneAssembly finds the earlier meeting, the only one marked done.
        Assert.Equal(first.assembly_id, AssemblyBO.GetFirstDoneAssembly(_manProcId, AssemblyType.OnMainAssembly).Assembly.Single().assembly_id)
        ' The overload taking a date finds no meeting for the day after the later one.
        Assert.Equal(0, AssemblyBO.GetCurrentAssembly(_manProcId, New Date(2024, 8, 21)).Assembly.Count)
        Assert.Equal("Представитель работников", AssemblyRepresentativeBO.GetForProcedure(_manProcId).AssemblyRepresentative.Single().name)

        Assert.True(AssemblyBO.Delete(current, True))
        ' Deleting the current meeting leaves only the first of the two.
        Assert.Equal(1, AssemblyBO.GetAssembliesByManProcID(_manProcId).Assembly.Count)
    End Sub

    <Fact>
    Public Sub MeetingCountsOnlyCreditorsIncludedByItsDate()
        Dim early = NewCreditor("Кредитор до собрания"), late = NewCreditor("Кредитор после собрания")
        ' The early creditor has 1000 in part 2 and 50 in part 4, both before the meeting; the
        ' late creditor's 700 in part 2 comes after it.
        Dim claimId = EnterClaim(early, 3, 2, 1000D, New Date(2024, 3, 1))
        EnterClaim(early, 3, 4, 50D, New Date(2024, 3, 1))
        EnterClaim(late, 3, 2, 700D, New Date(2024, 6, 1))
        Pay(claimId, 300D, New Date(2024, 4, 1))
        Dim meeting = New Date(2024, 5, 1)

        ' Only the early creditor's line is returned; the late creditor's claim is not yet
        ' included at the meeting date.
        Dim creditors = CreditorRegistryBO.GetIncludedByQueuePartAndDate(_manProcId, meeting, 2, 3)
        Assert.Equal(early, creditors.Single().contact_id)
        ' Early's part-2 claim: 1000 claimed − 300 paid = 700; the 50 in part 4 is left out,
        ' otherwise the result would be 750.
        Assert.Equal(700D, CreditorClaimBO.GetTotalClaimSumByCreditor(_manProcId, early, 3, meeting, 0, 2) -
                           CreditorClaimHistoryBO.GetTotalPaidSumByCreditorID(_manProcId, early, 3, meeting, 0, 2))
        ' 1000 counts the part-2 claim alone, while the NandRD variant adds the part-4 claim's 50
        ' for 1050; the late claim is after the date in both.
        Assert.Equal(1000D, CreditorRegistryBO.GetClaimSummByDateForReport(_manProcId, meeting))
        Assert.Equal(1050D, CreditorRegistryBO.GetClaimSummByDateForReportNandRD(_manProcId, meeting))

        Dim ds As New CreditorRegistryDS()
        CreditorRegistryBO.GetAllFirstSecondParts(_manProcId, 3, ds, True)
        ' Claims included by the meeting date are added to the same set as the queue's lines; the
        ' late creditor's claim is not among them, leaving two of the three claims.
        CreditorClaimBO.GetListIncludedByManProcId(ds, meeting, _manProcId)
        Assert.Equal(2, ds.CreditorRegistry.Count)
        Assert.Equal(2, ds.CreditorClaim.Count)
    End Sub

    <Fact>
    Public Sub LineNumberAndVersionDatesAreCheckedAgainstOtherClaims()
        Dim creditor = NewCreditor("Кредитор с версиями")
        Dim firstId = EnterClaim(creditor, 1, 0, 100D, New Date(2024, 1, 10))
        Dim secondId = EnterClaim(creditor, 1, 0, 200D, New Date(2024, 2, 10))
        Dim ds = CreditorClaimBO.GetById(secondId)
        Dim second = ds.CreditorClaim.FindByclaim_id(secondId)
        Dim firstLine = CreditorClaimBO.GetById(firstId).CreditorClaim(0).number_line

        ' The number is checked against the queue-1, part-0 claims other than secondId: the first
        ' claim's number clashes, the second's own number does not.
        Assert.True(CreditorClaimBO.IsNumberLineExist(_manProcId, Guid.Empty, 1, 0, secondId, firstLine.ToString()))
        Assert.False(CreditorClaimBO.IsNumberLineExist(_manProcId, Guid.Empty, 1, 0, secondId, second.number_line.ToString()))

        Dim original As New CreditorRegistryDS()
        ' A detached copy of the row as it was before the edit serves as the original for the
        ' update.
        original.CreditorClaim.ImportRow(second)
        second.date_in = New Date(2024, 2, 20)
        ' Moving date_in ten days later with an archive version makes GetPrevDate give the
        ' pre-edit date with False and the edited date with True.
        CreditorClaimBO.UpdateForCoOwners(second, original.CreditorClaim(0), True, ds, Nothing, True)
        Assert.Equal(New Date(2024, 2, 10), CreditorClaimBO.GetPrevDate(second, False))
        Assert.Equal(New Date(2024, 2, 20), CreditorClaimBO.GetPrevDate(second, True))
        ' No later version exists, so GetNextDate returns Date.MaxValue.
        Assert.Equal(Date.MaxValue, CreditorClaimBO.GetNextDate(second))
    End Sub

    <Fact>
    Public Sub BuildingCreditorKeepsItsNumberInTheBuildingList()
        Dim building = Guid.NewGuid(), creditor = NewCreditor("Дольщик"), other = NewCreditor("Другой дольщик")
        ' With no line yet for the building, the next creditor number is 1.
        Assert.Equal(1L, CreditorRegistryBO.GetNextCreditorNumberForBuilding(_manProcId, creditor, building))
        Dim ds As New CreditorRegistryDS()
        Dim line = CreditorRegistryBO.NewCreditorRegistryRow(ds)
        line.manproc_id = _manProcId : line.contact_id = creditor : line.building_id = building : line.queue = 100 : line.part = 0
        line.creditor_no = 5
        ds.CreditorRegistry.AddCreditorRegistryRow(line)
        CreditorClaimBO.CreateCreditorRegistry(ds)

        ' A creditor that has a line keeps its number 5; another creditor would get 6, the next
        ' after the highest, and has no number yet, shown as -1.
        Assert.Equal(5L, CreditorRegistryBO.GetNextCreditorNumberForBuilding(_manProcId, creditor, building))
        Assert.Equal(6L, CreditorRegistryBO.GetNextCreditorNumberForBuilding(_manProcId, other, building))
        Assert.Equal(-1L, CreditorRegistryBO.GetCreditorNumberForBuilding(_manProcId, other, building))
        Assert.Equal(line.registry_id, CreditorRegistryBO.GetByCreditorForBuildings(_manProcId, creditor, building).CreditorRegistry.Single().registry_id)
    End Sub

    <Fact>
    Public Sub AgendaVariantsAreNumberedOneALine()
        Dim item As New AssemblyBO.AgendaItem With {.Variants = "За" & vbCrLf & "Против" & vbCrLf}
        ' Lines are numbered from 1 and the trailing line break leaves no empty third item.
        Assert.Equal("1. За" & vbCrLf & "2. Против", AssemblyBO.GetAgendaVariants(item))
    End Sub

    ' The registry summary of a report: per queue and part, what stands in the registry at the
    ' date, what was paid on it, how many creditors and claims, and the claims excluded by then.
    <Fact>
    Public Sub RegistryTotalsCountWhatStandsInTheRegistryAtTheDate()
        Dim first = NewCreditor("ООО Первый")
        Dim second = NewCreditor("ООО Второй")
        Dim paidClaim = EnterClaim(first, 3, 1, 1000D, New Date(2024, 4, 1))
        EnterClaim(first, 3, 2, 300D, New Date(2024, 4, 1))
        Dim laterClaim = EnterClaim(second, 3, 1, 500D, New Date(2024, 6, 1))
        Pay(paidClaim, 250D, New Date(2024, 5, 1))
        Dim totals As New RegistryTotalsCalculator(New RegistryTotalsArgs(_manProcId))

        Dim may = New Date(2024, 5, 15)
        ' Before the second creditor's inclusion only the first creditor's parts 1 and 2 count:
        ' 1000 + 300 = 1300.
        Assert.Equal(1300D, totals.TotalSumClaimQueue(3, may))
        ' With the last two arguments (2, 0) the sum is part 1's 1000, and with (0, 2) it is part
        ' 2's 300.
        Assert.Equal(1000D, totals.TotalSumClaimQueue(3, may, False, 2, 0))
        Assert.Equal(300D, totals.TotalSumClaimQueue(3, may, False, 0, 2))
        Assert.Equal(250.0, totals.TotalSumPaidQueue(3, may))
        Assert.Equal(1, totals.CountCreditors(3, 1, may, False))

        Dim july = New Date(2024, 7, 1)
        ' After the second creditor's inclusion both count in part 1, and the sum is 1000 + 500 =
        ' 1500.
        Assert.Equal(2, totals.CountCreditors(3, 1, july, False))
        Assert.Equal(1500D, totals.TotalSumClaim(3, 1, july, False))

        ' Excluding the later claim splits part 1 into one included and one excluded claim, while
        ' TotalSumClaim with True still sums both to 1500.
        DataAccess.Execute("UPDATE CreditorClaim SET exclude_date = @p1 WHERE claim_id = @p0", Nothing, laterClaim, New Date(2024, 8, 1))
        Dim september = New Date(2024, 9, 1)
        Assert.Equal(1, totals.CountInClaims(3, 1, september, False))
        Assert.Equal(1, totals.CountExClaims(3, 1, september))
        Assert.Equal(1500D, totals.TotalSumClaim(3, 1, september, True))
    End Sub

    ' A pledge's share is its sum over the sum of the claim it secures, or of the co-creditors' claims.
    <Fact>
    Public Sub PawnShareIsTakenOfTheClaimOrOfTheCoCreditorsClaims()
        Dim ds As New CreditorRegistryDS()
        Dim group = Guid.NewGuid()
        ' These rows are only added to the in-memory set and never saved, so the percentages are
        ' computed from the set alone.
        For Each sum In {400D, 600D}
            Dim claim = CreditorClaimBO.NewCreditorClaimRow(ds)
            claim.claim_sum = sum
            claim.claim_group_id = group
            ds.CreditorClaim.AddCreditorClaimRow(claim)
        Next
        Dim pawn = CreditorClaimPawnBO.NewCreditorClaimPawnRow(ds)
        pawn.pawn_sum = 200D

        ' 200 pledged over the 400 claim gives 0.5.
        RegistryTotalsCalculator.CalcPawnPercent(pawn, ds.CreditorClaim(0).claim_id, ds.CreditorClaim)
        Assert.Equal(0.5D, pawn._percent)
        ' 200 over the group's 400 + 600 = 1000 gives 0.2.
        RegistryTotalsCalculator.CalcPawnPercentForCoCreditors(pawn, group, ds.CreditorClaim)
        Assert.Equal(0.2D, pawn._percent)
    End Sub

    ' The registry prints a claim's creditor with his details, addresses and bank.
    <Fact>
    Public Sub CreditorInfoOfAClaimNamesTheCreditorAndHisDetails()
        Dim creditor = NewCreditor("ООО Банк-Кредитор")
        ' INN and director are written straight into Contact and then read back through the claim.
        DataAccess.Execute("UPDATE Contact SET inn = '7702000000', director = 'Иванов И.И.' WHERE contact_id = @p0", Nothing, creditor)
        Dim claimId = EnterClaim(creditor, 3, 1, 100D, New Date(2024, 4, 1))

        Dim info = CreditorBO.GetCreditorInfo(CreditorClaimBO.GetById(claimId).CreditorClaim(0))

        ' The info array is read by position: 0 is the name, 1 is 'ИНН ' with the number, 4 is the
        ' director.
        Assert.Equal("ООО Банк-Кредитор", info(0))
        Assert.Equal("ИНН 7702000000", info(1))
        Assert.Equal("Иванов И.И.", info(4))
        Dim contacts = CreditorBO.GetListByDeptorEx(_manProcId, True, Date.MinValue)
        Assert.Contains(contacts.Contact, Function(c) c.contact_id = creditor)
    End Sub

    ' A meeting coming within the days gives the user one notice, however often the check runs;
    ' a meeting already held gives none.
    <Fact>
    Public Sub ComingMeetingIsNotifiedOnce()
        Dim procedures As New ManagerProcedureDS()
        ' The procedure row is built in memory with a random debtor and only passed to the check,
        ' never saved.
        Dim procedure = ManagerProcedureBO.NewManagerProcedureRow(procedures)
        procedures.ManagerProcedure.AddManagerProcedureRow(procedure)
        procedure.manproc_id = _manProcId
        procedure.deptor_id = Guid.NewGuid()
        Dim meetings As New AssemblyDS()
        ' Two meetings three days ahead, one not yet held and one already held.
        For Each done In {False, True}
            Dim meeting = AssemblyBO.NewAssemblyDatesRow(meetings)
            meeting.manproc_id = _manProcId
            meeting.assembly_date = Date.Today.AddDays(3)
            meeting.done = done
            meetings.Assembly.AddAssemblyRow(meeting)
        Next
        AssemblyBO.Create(meetings)
        Dim userId = Guid.NewGuid()

        For i = 1 To 2
            ' Run twice with 7 days ahead; the second run must not add another message.
            MessageBO.CheckNewAssembly(procedures, New DeptorDS(), userId, 7, False, DBCommon.g_Connection, Date.MinValue)
        Next

        Assert.Equal(1L, CLng(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM Messages WHERE user_id = @p0 AND object_id = @p1", Nothing, userId, meetings.Assembly(0).assembly_id)))
        ' One message for the open meeting and none at all for the held one.
        Assert.Equal(1L, CLng(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM Messages WHERE user_id = @p0", Nothing, userId)))
    End Sub

End Class
