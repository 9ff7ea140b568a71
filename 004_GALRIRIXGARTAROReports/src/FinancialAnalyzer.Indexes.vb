''' <summary>
''' Indicators of the financial analysis, by the names FinancialState.GetParameter computes.
''' </summary>
Public Enum FinancWellFoundnessIndexes
    TotalAssets
    ExtrafloatingAssets
    CorrectedExtrafloatingAssets
    FloatingAssets
    NDS
    LongtermReceivableAccounts
    QuickAssets
    QuickFloatingAssets
    ShorttermReceivableAccounts
    PotentiallyReturnableFloatingAssets
    InternalFunds
    Obligations
    LongtermObligations
    CurrentObligations
    NetReceipt
    GrossReceipt
    MonthlyAveragedReceipt
    NetProfit
    AbsoluteLiquidityCoef
    CurrentLiquidityCoef
    ObligationSecurityCoef
    CurrentSolvencyCoef
    AutonomyCoef
    InternalFundsSecurityCoef
    ExpiredDebtsFraction
    ReceivableAccountsFraction
    ROA
    NetProfitNorm
    ObligationsSecurityTotalCoef
    ObligationsSecurityFloatingCoef
    NetAssets
    DebtsFraction
    ShorttermDebtsFraction
    BankruptEstate
End Enum

''' <summary>
''' Income figures of the analysis; they accumulate over the year, so their total is taken by GetArsenalValue.
''' </summary>
Public Enum FinancProfitAnalisysResultIndexes
    NetReceipt
    PrimeCost
    VariableCost
    ConstantCost
End Enum

Partial Public Class FinancialAnalyzer

    ' Ряд Дата-Значение показателя
    Friend Function GetAnalisysVector(ByVal index As FinancWellFoundnessIndexes) As DateValueSeries
        Return GetCoefficient(index.ToString)
    End Function

    ' Значение показателя баланса на конец анализа
    Friend Function GetBaseParam(ByVal index As FinancWellFoundnessIndexes) As Double
        Return GetFinalValue(index.ToString)
    End Function

    ' Итог показателя отчёта о прибылях за весь период анализа
    Friend Function GetBaseParamFromAnalisysResults(ByVal index As FinancProfitAnalisysResultIndexes) As Double
        Return GetArsenalValue(index.ToString)
    End Function

End Class
