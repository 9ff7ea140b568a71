Namespace GARTARO.Domain

    ''' <summary>
    ''' What the account summary of a procedure shows (the filter dialog of the summary): the
    ''' account groups, the kinds of operation, the period and the 50-rows limit. Kept per user as
    ''' JSON in UserList.account_summary_settings; AccountTransactionBO.GetAccountSummary reads it.
    ''' </summary>
    Public Class AccountSummarySettings

        Public Property ShowDebtorAccountGroup As Boolean
        Public Property ShowManagerAccountGroup As Boolean
        Public Property ShowDepositAccountGroup As Boolean
        Public Property ShowPledgeAccountGroup As Boolean
        Public Property ShowIncomes As Boolean
        Public Property ShowOutcomes As Boolean
        Public Property ShowUnacceptedOutcomes As Boolean
        Public Property ShowPaymentsWithoutBankCommision As Boolean
        Public Property ShowOutcomesOnBankCommision As Boolean
        Public Property ShowFirst50Rows As Boolean
        Public Property ShowForAllTime As Boolean
        Public Property UseShowAllSettings As Boolean
        Public Property DateBegin As Date?
        Public Property DateEnd As Date = Date.Today

        Public Function Clone() As AccountSummarySettings
            Return CType(MemberwiseClone(), AccountSummarySettings)
        End Function

        ''' <summary>The preset of the "show all" mode: every group and kind, all time, every row.</summary>
        Public Shared Function GetShowAllRowsSettings() As AccountSummarySettings
            Return New AccountSummarySettings() With {
                .ShowDebtorAccountGroup = True, .ShowManagerAccountGroup = True, .ShowDepositAccountGroup = True,
                .ShowPledgeAccountGroup = True, .ShowIncomes = True, .ShowOutcomes = True, .ShowUnacceptedOutcomes = True,
                .ShowPaymentsWithoutBankCommision = True, .ShowOutcomesOnBankCommision = True, .ShowForAllTime = True,
                .UseShowAllSettings = True}
        End Function

    End Class

End Namespace
