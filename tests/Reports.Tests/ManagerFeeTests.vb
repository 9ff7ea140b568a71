' Checks the manager fee calculators. Two cases give ManagerFee fixed inputs and compare the asset
' part A, the staff coefficient K_emp and the rounded Fee. The third stores a registry entry, a
' claim and a payment in the test database, reads the procedure row back, and lets ManagerFeeN
' derive the paid share and the fee from them.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Reports
Imports Xunit

Public Class ManagerFeeTests

    ' (10000 + 30000 + 0.000065 * (500e6 - 300e6)) * 1.2 (300 staff) * 1 * 1.1 (средний) = 69960, rounded to hundreds.
    <Fact>
    Public Sub CalculateFee_MiddleTier_RoundsToHundreds()
        ' The expected A of 43000 is 30000 plus 0.000065 × 200,000,000 = 13000, and 69960 rounds
        ' to 70000.
        Dim result = ManagerFee.Instance.CalculateFee(New ManagerFee.Input(500000000, 300, 1, DBCommon.SecurityLevels.средний))
        Assert.Equal(43000, result.A, 6)
        Assert.Equal(1.2, result.K_emp)
        Assert.Equal(70000, result.Fee)
    End Sub

    ' The tier limits are inclusive: 300,000,000 and 200 staff stay in the lower tiers.
    <Fact>
    Public Sub CalculateFee_AtLimits_UsesLowerTiers()
        ' By the same formula there is no excess over 300,000,000 and every coefficient is 1, so
        ' 10000 + 30000 = 40000, already a whole hundred.
        Dim result = ManagerFee.Instance.CalculateFee(New ManagerFee.Input(300000000, 200, 1, DBCommon.SecurityLevels.нет))
        Assert.Equal(30000, result.A, 6)
        Assert.Equal(1, result.K_emp)
        Assert.Equal(40000, result.Fee)
    End Sub

    ' The claims total of a procedure is 3,000,000,000 (above Integer.MaxValue), of which 2,400,000,000 is paid:
    ' 80 % of the claims are paid, so the highest tier (0.07) applies to the paid sum.
    <Fact>
    Public Sub CalculateFee_ClaimsAboveIntegerRange_UsesThePaidShare()
        Dim fixture As New ReportsDatabaseFixture()
        Dim procedure = DocumentGenerationTests.NewSavedProcedure(Nothing)
        Dim manprocId = procedure.manproc_id
        Dim registryId = Guid.NewGuid()
        ' The claim below points to this registry entry through registry_id, so the entry is
        ' inserted first.
        DataAccess.Execute("INSERT INTO CreditorRegistry (registry_id, manproc_id, creditor_no, number_line, queue, part) VALUES (@p0, @p1, 1, 1, 1, 0)",
                           Nothing, registryId, manprocId)
        Dim claimId = Guid.NewGuid()
        ' The D suffix makes the sum a Decimal, so 3,000,000,000 reaches the database without
        ' Integer overflow.
        DataAccess.Execute("INSERT INTO CreditorClaim (claim_id, root_id, registry_id, manproc_id, claim_sum, date_in, include) VALUES (@p0, @p0, @p1, @p2, @p3, @p4, TRUE)",
                           Nothing, claimId, registryId, manprocId, 3000000000D, New Date(2024, 4, 1))
        Dim histId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO CreditorClaimHistory (hist_id, root_id, claim_id, date_paid, sum_paid) VALUES (@p0, @p0, @p1, @p2, @p3)",
                           Nothing, histId, claimId, New Date(2024, 5, 1), 2400000000D)
        ' The row is read after the inserts, so the calculator works on the stored claim and
        ' payment.
        Dim row = ManagerProcedureBO.GetById(procedure.manager_id, procedure.procedure_id, procedure.deptor_id).ManagerProcedure(0)

        Dim result = ManagerFeeN.Instance.CalculateFee(New ManagerFeeN.Input(0, DBCommon.GetGuid(DBCommon.ManagerProcedureType.BaseProcedure), VUProcedureResult.ProcedureStopping, row) With {._Date = New Date(2024, 6, 1)})
        Assert.Equal(80, result.ClaimPercent)
        Assert.Equal(2400000000.0, result.SumForPercent)
        ' 0.07 × 2,400,000,000 = 168,000,000.
        Assert.Equal(168000000.0, result.Fee)
    End Sub

End Class
