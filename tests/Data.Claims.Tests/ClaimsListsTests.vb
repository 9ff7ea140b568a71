''' <summary>The claims from court documents, the meeting's task, the obligations and the buildings.</summary>
Public Class ClaimsListsTests
    Implements IClassFixture(Of ClaimsDatabaseFixture)

    ''' <summary>
    ''' Each test instance has its own procedure id, so the lists it reads contain only its rows.
    ''' </summary>
    Private ReadOnly _manProcId As Guid = Guid.NewGuid()

    Public Sub New(ByVal fixture As ClaimsDatabaseFixture)
    End Sub

    ''' <summary>
    ''' Inserts a registry line in SQL with creditor number, line, queue 3 and part 1 fixed.
    ''' </summary>
    Private Function NewRegistryLine(ByVal creditorName As String, Optional ByVal buildingId As Object = Nothing) As Guid
        Dim contacts As New ContactDS()
        contacts.Contact.AddContactRow(ContactBO.NewContactRow(contacts))
        contacts.Contact(contacts.Contact.Count - 1).shortname = creditorName
        Dim registryId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO CreditorRegistry (registry_id, manproc_id, contact_id, creditor_no, number_line, queue, part, building_id) VALUES (@p0, @p1, @p2, 1, 1, 3, 1, @p3)",
                           Nothing, registryId, _manProcId, ContactBO.Create(contacts), If(buildingId, DBNull.Value))
        Return registryId
    End Function

    Private Function NewClaim(ByVal registryId As Guid, ByVal sum As Decimal, ByVal courtDocId As Object, ByVal archived As Boolean) As Guid
        Dim claimId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO CreditorClaim (claim_id, registry_id, manproc_id, claim_sum, date_in, casebook_doc_id, is_archive, include) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, TRUE)",
                           Nothing, claimId, registryId, _manProcId, sum, New Date(2024, 4, 1), If(courtDocId, DBNull.Value), archived)
        Return claimId
    End Function

    ' Only the current claims taken from a court document are listed, with their creditor.
    <Fact>
    Public Sub ClaimsFromCourtDocumentsAreListedWithTheirCreditor()
        Dim registryId = NewRegistryLine("ПАО Банк")
        Dim courtDocId = Guid.NewGuid()
        Dim fromCourt = NewClaim(registryId, 1500D, courtDocId, False)
        NewClaim(registryId, 700D, Nothing, False)
        NewClaim(registryId, 900D, courtDocId, True)

        ' Of the three claims only one is both current and from a court document; the plain claim
        ' and the archived one are left out.
        Dim claim = CaseBookCreditorClaimBO.GetClaimsByManProcId(_manProcId).Single()
        Assert.Equal(fromCourt, claim.ClaimId)
        Assert.Equal(courtDocId, claim.CourtDocId)
        Assert.Equal("ПАО Банк", claim.CreditorName)
        Assert.Equal(1500D, claim.ClaimSum)
    End Sub

    ' A meeting with a date becomes the user's task in the scheduler; one without a date does not.
    <Fact>
    Public Sub MeetingWithADateBecomesTheUsersTask()
        Dim ds As New AssemblyDS()
        Dim dated = AssemblyBO.NewAssemblyDatesRow(ds)
        dated.manproc_id = _manProcId
        dated.assembly_date = New Date(2024, 5, 20, 11, 0, 0)
        Dim undated = AssemblyBO.NewAssemblyDatesRow(ds)
        undated.manproc_id = _manProcId
        Dim userId = Guid.NewGuid()

        ' The user is passed as an anonymous object whose Id is read as the assignee.
        AssemblyAppointmentBO.CreateAppointmentForAssembly(dated, New With {.Id = userId})
        AssemblyAppointmentBO.CreateAppointmentForAssembly(undated, New With {.Id = userId})

        ' Only one appointment row is expected, for the dated meeting.
        Dim tasks = DataAccess.Fill(New DataTable(), "SELECT ref_id, appointment_date, assignee_id FROM Appointments WHERE manproc_id = @p0", Nothing, _manProcId)
        Assert.Equal(dated.assembly_id, CType(tasks.Rows.Cast(Of DataRow)().Single()("ref_id"), Guid))
        Assert.Equal(dated.assembly_date, CDate(tasks.Rows(0)("appointment_date")))
        Assert.Equal(userId, CType(tasks.Rows(0)("assignee_id"), Guid))
    End Sub

    <Fact>
    Public Sub ObligationWithoutVoteIsToldApartUntilDeleted()
        Dim ds As New CommitmentDS()
        Dim nonVoting = CommitmentBO.NewCommitmentRow(ds)
        ' A random suffix keeps each run's names apart, since these rows carry no procedure id.
        nonVoting.commitment_name = "Субординированный заём " & Guid.NewGuid().ToString("N")
        nonVoting.non_voting = True
        ds.Commitment.AddCommitmentRow(nonVoting)
        Dim voting = CommitmentBO.NewCommitmentRow(ds)
        voting.commitment_name = "Поставка " & Guid.NewGuid().ToString("N")
        ds.Commitment.AddCommitmentRow(voting)
        CommitmentBO.Create(ds)

        Assert.True(CommitmentBO.IsNonVoting(nonVoting.commitment_id))
        Assert.False(CommitmentBO.IsNonVoting(voting.commitment_id))
        Assert.Contains(CommitmentBO.GetAll().Commitment, Function(c) c.commitment_id = voting.commitment_id)
        CommitmentBO.Delete(nonVoting.commitment_id)
        ' Once deleted, the obligation reads as not non-voting, the same as a voting one.
        Assert.False(CommitmentBO.IsNonVoting(nonVoting.commitment_id))
    End Sub

    ' Buildings are numbered on within the procedure and found by the registry line of their creditor.
    <Fact>
    Public Sub BuildingsAreNumberedOnAndFoundByTheirRegistryLine()
        Dim ds As New BuildingDS()
        For Each name In {"Корпус 1", "Корпус 2"}
            Dim building = ds.Building.NewBuildingRow()
            building.building_id = Guid.NewGuid()
            building.manproc_id = _manProcId
            building.number = BuildingBO.GetNextBuildingNumber(_manProcId)
            building.name = name
            ds.Building.AddBuildingRow(building)
            ' Create runs inside the loop, so the second GetNextBuildingNumber sees the first
            ' building saved and returns 2.
            BuildingBO.Create(ds)
        Next
        Dim second = ds.Building(1)
        Assert.Equal(2, second.number)
        Dim registryId = NewRegistryLine("Дольщик", second.building_id)

        Assert.Equal("Корпус 2", BuildingBO.GetByRegistry(registryId).name)
        ' An unknown registry id gives Nothing.
        Assert.Null(BuildingBO.GetByRegistry(Guid.NewGuid()))
        ' The names are expected in the order the buildings were created.
        Assert.Equal({"Корпус 1", "Корпус 2"}, BuildingBO.GetByManProc(_manProcId).Building.Select(Function(b) b.name))
    End Sub

End Class
