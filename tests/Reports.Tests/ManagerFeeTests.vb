Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Reports
Imports Xunit

Public Class ManagerFeeTests

    ' (10000 + 30000 + 0.000065 * (500e6 - 300e6)) * 1.2 (300 staff) * 1 * 1.1 (средний) = 69960, rounded to hundreds.
    <Fact>
    Public Sub CalculateFee_MiddleTier_RoundsToHundreds()
        Dim result = ManagerFee.Instance.CalculateFee(New ManagerFee.Input(500000000, 300, 1, DBCommon.SecurityLevels.средний))
        Assert.Equal(43000, result.A, 6)
        Assert.Equal(1.2, result.K_emp)
        Assert.Equal(70000, result.Fee)
    End Sub

    ' The tier limits are inclusive: 300,000,000 and 200 staff stay in the lower tiers.
    <Fact>
    Public Sub CalculateFee_AtLimits_UsesLowerTiers()
        Dim result = ManagerFee.Instance.CalculateFee(New ManagerFee.Input(300000000, 200, 1, DBCommon.SecurityLevels.нет))
        Assert.Equal(30000, result.A, 6)
        Assert.Equal(1, result.K_emp)
        Assert.Equal(40000, result.Fee)
    End Sub

End Class
