''' <summary>Current payments, the distribution of a sum, the table of queues and the participants' statuses.</summary>
Public Class CurrentAndQueuesTests
    Implements IClassFixture(Of ClaimsDatabaseFixture)

    Private ReadOnly _manProcId As Guid = Guid.NewGuid()

    Public Sub New(ByVal fixture As ClaimsDatabaseFixture)
    End Sub

    Private Function EnterClaim(ByVal name As String, ByVal queue As Byte, ByVal part As Byte, ByVal sum As Decimal, ByVal include As Boolean) As Guid
        Dim contacts As New ContactDS()
        Dim contact = ContactBO.NewContactRow(contacts)
        contacts.Contact.AddContactRow(contact)
        contact.shortname = name
        Dim contactId = ContactBO.Create(contacts)
        Dim ds As New CreditorRegistryDS()
        Dim line = CreditorRegistryBO.NewCreditorRegistryRow(ds)
        line.manproc_id = _manProcId : line.contact_id = contactId : line.queue = queue : line.part = part
        ds.CreditorRegistry.AddCreditorRegistryRow(line)
        Dim claim = CreditorClaimBO.NewCreditorClaimRow(ds)
        claim.registry_id = line.registry_id : claim.manproc_id = _manProcId : claim.claim_sum = sum
        claim.include = include : claim.date_in = New Date(2024, 3, 1)
        ds.CreditorClaim.AddCreditorClaimRow(claim)
        CreditorClaimBO.Create(ds, "", Nothing)
        Return claim.claim_id
    End Function

    ' Claims of current payments (queues 11 to 15) are listed apart from the registry's; a sum
    ' distributed among them goes in proportion to what is left on each and is saved as payments.
    <Fact>
    Public Sub CurrentClaimsAreApartAndGetTheSumInProportion()
        Dim rent = EnterClaim("Арендодатель", 12, 0, 3000D, True)
        EnterClaim("Охрана", 12, 0, 1000D, True)
        EnterClaim("Банк", 3, 1, 5000D, True)

        Dim current = CreditorClaimBO.GetListCurrent(_manProcId, New CreditorRegistryDS(), 2, True)
        Assert.Equal(2, current.CreditorClaim.Count)
        Assert.Equal(1, CreditorClaimBO.GetFilteredList(_manProcId, Nothing, 0, 0, False, False, True, Nothing).CreditorClaim.Count)
        Assert.Equal(2, CreditorRegistryBO.GetListCurrent(_manProcId, Nothing, Nothing, 0, True, True).CreditorRegistry.Count)

        Dim total As Decimal
        Dim claims = CreditorClaimBO.CalculateForDistributeClaim(current, total)
        Assert.Equal(4000D, total)
        Dim payments = CreditorClaimBO.DistributeClaimCurrent(True, claims, 2000, New Date(2024, 5, 1), "Распределение")
        CreditorClaimHistoryBO.Create(payments)

        Assert.Equal(1500D, CreditorClaimHistoryBO.GetSumPaid(rent, Date.MaxValue, Guid.Empty, False))
        Assert.Equal(2, CreditorClaimBO.GetListCurrent(_manProcId, New CreditorRegistryDS(), 0, True, True).CreditorClaim.Count)
        Assert.True(CreditorClaimHistoryBO.HasHistoryAfterDateByQueue(_manProcId, 12, 0, New Date(2024, 4, 1)))
    End Sub

    ' The table of queues puts a claim "за реестром" of the third queue (42) into part 21 of
    ' queue 4, counts only included claims unless the registry is off, and ends with the total.
    <Fact>
    Public Sub QueueTableSumsQueuesPartsAndTotal()
        EnterClaim("Поставщик", 3, 2, 700D, True)
        EnterClaim("Опоздавший", 42, 2, 300D, True)
        EnterClaim("Не включённый", 3, 2, 10000D, False)

        Dim table = RegistryFacade.GetQueueTable(New RegistryTotalsArgs(_manProcId), Date.MaxValue, False, Guid.Empty, False)
        Assert.Equal(700D, table.First(Function(q) q.Number = 3).Parts.First(Function(p) p.Number = 2).Sum)
        Assert.Equal(300D, table.First(Function(q) q.Number = 4).Parts.First(Function(p) p.Number = 21).Sum)
        Assert.Equal(1000D, table.Single(Function(q) q.Name = "Всего:").Sum)
        Assert.Equal(300D, CreditorClaimBO.GetClaimSumOutRegistry(_manProcId, Date.MaxValue))

        Dim all = New RegistryTotalsArgs(_manProcId) With {.RegistryOff = True}
        Assert.Equal(11000D, RegistryFacade.GetQueueTable(all, Date.MaxValue, False, Guid.Empty, False).Single(Function(q) q.Number = 0).Sum)
    End Sub

    ' The meeting data names a participant by its status text; it must lead back to the status.
    <Fact>
    Public Sub RepresentativeStatusIsFoundByItsText()
        Dim status = GALRIRIX.Common.DataMap.CodeAndDescriptionAttribute.GetValueByDescription(GetType(StatusRepr), "Представитель работников должника")
        Assert.Equal(CInt(StatusRepr.Deptor_defended), status)
        Assert.Equal("Представитель работников должника", AssemblyRepresentativeBO.GetTextStatus(StatusRepr.Deptor_defended, Nothing))
        Assert.Equal("Свой текст", AssemblyRepresentativeBO.GetTextStatus(StatusRepr.Owner, "Свой текст"))
    End Sub

End Class
