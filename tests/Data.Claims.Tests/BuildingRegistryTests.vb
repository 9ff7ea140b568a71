''' <summary>
''' Checks the per-building register of dwelling claims against Building, CreditorRegistry and
''' CreditorClaim rows written straight in SQL. Creditors are made through ContactBO, and
''' NewBuilding then adds one building, one registry line and a claim row per flat. Each test then
''' reads RegistryBuildingsFacade, or copies the procedure with ManagerProcedureBO first. The facade
''' is built from a procedure id, a report date and a creditor id, so one set of rows can be read at
''' several dates or for one creditor.
''' </summary>
Public Class BuildingRegistryTests
    Implements IClassFixture(Of ClaimsDatabaseFixture)

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every row a test inserts and every read it
    ''' makes is tied to its own procedure.
    ''' </summary>
    Private ReadOnly _manProcId As Guid = Guid.NewGuid()

    ''' <summary>
    ''' Takes the fixture so xUnit opens the shared connection before the tests run; nothing from it
    ''' is kept.
    ''' </summary>
    Public Sub New(ByVal fixture As ClaimsDatabaseFixture)
    End Sub

    Private Shared Function NewCreditor(ByVal name As String) As Guid
        Dim ds As New ContactDS()
        ds.Contact.AddContactRow(ContactBO.NewContactRow(ds))
        ' The row just added is the last in the table, so Count - 1 reaches it to set the name
        ' before Create saves the set and returns the contact id.
        ds.Contact(ds.Contact.Count - 1).shortname = name
        Return ContactBO.Create(ds)
    End Function

    ' A building with one creditor's line and its claims for flats; returns the building's id.
    Private Function NewBuilding(ByVal number As Integer, ByVal creditorId As Guid, ByVal claims As Decimal()()) As Guid
        Dim buildingId = Guid.NewGuid()
        ' The building number passed in is what the register's line numbers start with, as in 2.1,
        ' 2.2, 2.3 in the test below.
        DataAccess.Execute("INSERT INTO Building (building_id, manproc_id, number, name, address, fulladdress) VALUES (@p0, @p1, @p2, 'Дом', 'ул. Лесная, 1', 'г. Тверь, ул. Лесная, 1')",
                           Nothing, buildingId, _manProcId, number)
        Dim registryId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO CreditorRegistry (registry_id, manproc_id, contact_id, creditor_no, number_line, queue, part, date_in, building_id) " &
                           "VALUES (@p0, @p1, @p2, 1, 1, 3, 1, @p3, @p4)", Nothing, registryId, _manProcId, creditorId, New Date(2024, 2, 1), buildingId)
        ' Each inner array is {building_sum, building_rest} for one flat; @p3 = i + 1 fills
        ' claim_no, number_line and the flat label, so flats are numbered 1, 2, 3 in array order.
        For i = 0 To claims.Length - 1
            DataAccess.Execute("INSERT INTO CreditorClaim (claim_id, registry_id, manproc_id, claim_no, number_line, claim, building_id, building_info, building_sum, building_rest, include, date_in) " &
                               "VALUES (@p0, @p1, @p2, @p3, @p3, 'Договор долевого участия', @p4, 'Квартира ' || @p3, @p5, @p6, TRUE, @p7)",
                               Nothing, Guid.NewGuid(), registryId, _manProcId, CLng(i + 1), buildingId, claims(i)(0), claims(i)(1), New Date(2024, 2, 1))
        Next
        Return buildingId
    End Function

    ' The register of a building numbers its lines after the building, sums the paid and unpaid
    ' parts of the claims still in it, and lists an excluded claim with its grounds.
    <Fact>
    Public Sub RegisterOfDwellingsIsBuiltPerBuilding()
        Dim creditor = NewCreditor("Иванов И.И.")
        Dim buildingId = NewBuilding(2, creditor, {({3000000D, 1000000D}), ({2000000D, 0D}), ({500000D, 500000D})})
        ' Only claim 3 gets an exclusion date and reason, which makes it the excluded one.
        DataAccess.Execute("UPDATE CreditorClaim SET exclude_date = @p1, exclude_reason = 'Определение суда' WHERE building_id = @p0 AND claim_no = 3",
                           Nothing, buildingId, New Date(2024, 3, 1))

        Dim building = New RegistryBuildingsFacade(_manProcId, New Date(2024, 4, 1), Guid.Empty).BuildingsRegistryData.Single()
        Assert.Equal("2.1", building.GetCreditorRows().Single().NumberStr)
        Assert.Equal("Иванов И.И.", building.GetCreditorRows().Single().Name)
        ' The excluded claim keeps its number 2.3 among the claim rows and is also the single
        ' history row.
        Assert.Equal({"2.1", "2.2", "2.3"}, building.GetClaimRows().Select(Function(c) c.NumberStr).ToArray())
        Dim excluded = building.GetHistoryRows().Single()
        Assert.True(excluded.IsExclude)
        ' ExcludeDate is compared as a day.month.year string, not as a Date.
        Assert.Equal("01.03.2024", excluded.ExcludeDate)
        Dim summary = building.GetSummary()
        ' Claim 3 is left out: 3,000,000 + 2,000,000 = 5,000,000 paid and 1,000,000 + 0 =
        ' 1,000,000 rest; claim 2's zero rest makes it the one paid-off claim.
        Assert.Equal(5000000D, summary.SumPaid)
        Assert.Equal(1000000D, summary.SumRest)
        Assert.Equal(1, summary.ExcludedClaimCount)
        Assert.Equal(1, summary.PaidOffClaimCount)
        ' Before the exclusion the claim still counts.
        Assert.Equal(0, New RegistryBuildingsFacade(_manProcId, New Date(2024, 2, 15), Guid.Empty).BuildingsRegistryData.Single().GetSummary().ExcludedClaimCount)
    End Sub

    ' An extract for a creditor takes only the buildings the creditor has lines in.
    <Fact>
    Public Sub ExtractHasOnlyTheCreditorsBuildings()
        Dim first = NewCreditor("Петров П.П."), second = NewCreditor("Сидоров С.С.")
        NewBuilding(1, first, {({100D, 0D})})
        Dim secondBuilding = NewBuilding(2, second, {({200D, 50D})})

        ' Date.MinValue with the second creditor's id; the first creditor's building must not
        ' appear.
        Dim extract = New RegistryBuildingsFacade(_manProcId, Date.MinValue, second).BuildingsRegistryData
        Assert.Equal(secondBuilding, extract.Single().BuildingRow.building_id)
        Assert.True(extract.Single().GetClaimRows().Single().Show)
    End Sub

    ' A procedure's move gives the new procedure copies of the buildings and claims, each copy
    ' pointing at the copies it belongs to.
    <Fact>
    Public Sub MoveDuplicatesTheRegistryWithItsReferences()
        Dim creditor = NewCreditor("ООО Дольщик")
        NewBuilding(1, creditor, {({10D, 5D}), ({20D, 0D})})
        Dim newManProcId = Guid.NewGuid()

        ' After the copy, reads under the new id see only the copied rows, since the originals
        ' keep the old procedure id.
        ManagerProcedureBO.DuplicateRelated(_manProcId, newManProcId)

        Dim copied = New RegistryBuildingsFacade(newManProcId, Date.MinValue, Guid.Empty).BuildingsRegistryData.Single()
        Assert.Equal(2, copied.GetClaimRows().Count)
        Assert.Equal(1, copied.GetCreditorRows().Count)
        ' Counts copied claims whose registry line still has another procedure's id; zero means
        ' each claim copy points at a copied line.
        Assert.Equal(0L, CLng(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM CreditorClaim c JOIN CreditorRegistry r ON r.registry_id = c.registry_id " &
                                                        "WHERE c.manproc_id = @p0 AND r.manproc_id <> @p0", Nothing, newManProcId)))
    End Sub

End Class
