Imports Npgsql

''' <summary>Opens g_Connection on the local test database that scripts/db.sh prepares.</summary>
Public Class ClaimsDatabaseFixture
    Public Sub New()
        If DBCommon.g_Connection Is Nothing OrElse DBCommon.g_Connection.State <> ConnectionState.Open Then
            Dim conn As New NpgsqlConnection("Host=localhost;Port=5432;Database=gartaro;Username=gartaro;Password=gartaro")
            conn.Open()
            DBCommon.g_Connection = conn
        End If
    End Sub
End Class

Public Class ClaimsDataTests
    Implements IClassFixture(Of ClaimsDatabaseFixture)

    Private ReadOnly _manProcId As Guid = Guid.NewGuid()

    Public Sub New(ByVal fixture As ClaimsDatabaseFixture)
    End Sub

    Private Shared Function NewCreditor(ByVal name As String) As Guid
        Dim ds As New ContactDS()
        Dim row = ContactBO.NewContactRow(ds)
        row.shortname = name
        Return ContactBO.Create(ds)
    End Function

    ' A creditor's claim entered the way the claim form does it: a registry line, then the claim.
    Private Function EnterClaim(ByVal contactId As Guid, ByVal queue As Byte, ByVal part As Byte, ByVal sum As Decimal, ByVal dateIn As Date) As Guid
        Dim ds As New CreditorRegistryDS()
        CreditorRegistryBO.GetByCreditor(_manProcId, queue, part, contactId, ds, False, Nothing)
        Dim registryId As Guid
        If ds.CreditorRegistry.Count = 0 Then
            Dim line = CreditorRegistryBO.NewCreditorRegistryRow(ds)
            line.manproc_id = _manProcId
            line.contact_id = contactId
            line.queue = queue
            line.part = part
            line.creditor_no = CreditorRegistryBO.GetNextCreditorNumber(_manProcId, contactId, Nothing)
            line.number_line = CreditorRegistryBO.GetNextNumberLine(_manProcId, queue, part, Guid.Empty, Nothing)
            ds.CreditorRegistry.AddCreditorRegistryRow(line)
            registryId = line.registry_id
        Else
            registryId = ds.CreditorRegistry(0).registry_id
        End If
        Dim claim = CreditorClaimBO.NewCreditorClaimRow(ds)
        claim.registry_id = registryId
        claim.manproc_id = _manProcId
        claim.claim_no = CreditorClaimBO.GetNextNumber(_manProcId, Guid.Empty, queue, Nothing)
        claim.number_line = CreditorClaimBO.GetNextNumberLine(_manProcId, queue, part, Guid.Empty, Nothing)
        claim.claim_sum = sum
        claim.include = True
        claim.date_in = dateIn
        ds.CreditorClaim.AddCreditorClaimRow(claim)
        CreditorClaimBO.Create(ds, "", Nothing)
        Return claim.claim_id
    End Function

    Private Shared Sub Pay(ByVal claimId As Guid, ByVal sum As Decimal, ByVal datePaid As Date)
        Dim ds As New CreditorRegistryDS()
        Dim hist = CreditorClaimHistoryBO.NewCreditorClaimHistoryRow(ds)
        hist.claim_id = claimId
        hist.sum_paid = sum
        hist.date_paid = datePaid
        hist.number_line = CreditorClaimHistoryBO.GetNextNumberLineAndExclude(datePaid, claimId, Nothing)
        ds.CreditorClaimHistory.AddCreditorClaimHistoryRow(hist)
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
        Assert.Equal(750D, claim.CreditorClaim(0)._sum_rest)
        Assert.Equal(1, claim.CreditorRegistry.Count)
        Assert.Equal(1L, claim.CreditorClaim(0).claim_no)

        Assert.Equal(1000D, CreditorClaimBO.GetTotalClaimSum(_manProcId, New Date(2024, 5, 15)))
        Assert.Equal(1500D, CreditorClaimBO.GetTotalClaimSum(_manProcId, New Date(2024, 7, 1)))
        Assert.Equal(2, CreditorClaimBO.GetListByQueue(_manProcId, 3, 1, New Date(2024, 7, 1)).CreditorClaim.Count)
        Assert.Equal(250D, CreditorClaimHistoryBO.GetTotalSumPaidByDateAndPartIncluded(_manProcId, 3, New Date(2024, 7, 1)))
        Assert.Equal(1, CreditorRegistryBO.GetIncludedCreditorCountByDate(_manProcId, New Date(2024, 7, 1)))
        Dim line = CreditorRegistryBO.GetAllByManProcId(_manProcId).CreditorRegistry.Single()
        Assert.Equal(1500D, line._claim_sum)
        Assert.Equal(1250D, line._sum_rest)
    End Sub

    ' Saving with an archive keeps the old version apart; the current lists show only the new one.
    <Fact>
    Public Sub ClaimChangedWithArchiveKeepsOldVersion()
        Dim claimId = EnterClaim(NewCreditor("Банк"), 3, 1, 100D, New Date(2024, 4, 1))
        Dim original = CreditorClaimBO.GetById(claimId)
        Dim edited = CreditorClaimBO.GetById(claimId)
        edited.CreditorClaim(0).claim_sum = 300D
        CreditorClaimBO.Update(edited.CreditorClaim(0), original.CreditorClaim(0), True, edited, Nothing, False)

        Assert.Equal(300D, CreditorClaimBO.GetAllByManProcId(_manProcId).CreditorClaim.Single().claim_sum)
        Dim all = CreditorClaimBO.GetAllByManProcId(_manProcId, True).CreditorClaim
        Dim archived = all.Single(Function(c) c.is_archive)
        Assert.Equal(100D, archived.claim_sum)
        Assert.Equal(archived.claim_id, all.Single(Function(c) Not c.is_archive).prev_id)
    End Sub

    ' A paid claim is deleted only when forced, and then with all its versions and history.
    <Fact>
    Public Sub PaidClaimIsDeletedOnlyWhenForced()
        Dim claimId = EnterClaim(NewCreditor("ИП Сидоров"), 2, 0, 100D, New Date(2024, 4, 1))
        Pay(claimId, 10D, New Date(2024, 4, 2))
        Dim rows As New List(Of CreditorRegistryDS.CreditorClaimRow)(CreditorClaimBO.GetById(claimId).CreditorClaim)

        Assert.False(CreditorClaimBO.Delete(rows, False))
        Assert.Equal(1, CreditorClaimBO.GetById(claimId).CreditorClaim.Count)
        Assert.True(CreditorClaimBO.Delete(rows, True))
        Assert.Equal(0, CreditorClaimBO.GetById(claimId).CreditorClaim.Count)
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
        Assert.Equal(second.assembly_id, current.assembly_id)
        Assert.Contains("Отчёт управляющего", current.json)
        Assert.Equal(first.assembly_id, AssemblyBO.GetFirstDoneAssembly(_manProcId, AssemblyType.OnMainAssembly).Assembly.Single().assembly_id)
        Assert.Equal(0, AssemblyBO.GetCurrentAssembly(_manProcId, New Date(2024, 8, 21)).Assembly.Count)
        Assert.Equal("Представитель работников", AssemblyRepresentativeBO.GetForProcedure(_manProcId).AssemblyRepresentative.Single().name)

        Assert.True(AssemblyBO.Delete(current, True))
        Assert.Equal(1, AssemblyBO.GetAssembliesByManProcID(_manProcId).Assembly.Count)
    End Sub

End Class
