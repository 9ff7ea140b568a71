' Tests the account summary and the sale and repayment of a debtor's claim against the shared
' database the fixture opens. NewAccount and AddTransaction build accounts and transactions under
' a fresh procedure id, so each test reads only its own rows. The tests check three things. The
' first is which summary rows the settings switches keep. The second is how sale proceeds become
' an income, a single outcome or a paired transfer, depending on whether a deposit account exists.
' The third is how editing a repayment income shifts the debt's repaid sum.
Imports GARTARO.Domain

''' <summary>The account summary of a procedure, the sale proceeds of a debtor's claim and its repayment.</summary>
Public Class AccountSummaryTests
    Implements IClassFixture(Of DatabaseFixture)

    Public Sub New(ByVal fixture As DatabaseFixture)
    End Sub

    ''' <summary>
    ''' Saves an account of the given group with a zero starting balance, which is the second
    ''' argument of AccountBO.Create, and returns the id the saved row carries.
    ''' </summary>
    Private Shared Function NewAccount(ByVal manprocId As Guid, ByVal group As Integer) As Guid
        Dim ds As New AccountDS()
        Dim account = AccountBO.NewAccountRow(ds)
        account.manproc_id = manprocId
        account.account_name = "Счёт " & group
        account.account_group = group
        ds.Account.AddAccountRow(account)
        AccountBO.Create(ds, 0D)
        Return account.account_id
    End Function

    Private Shared Sub AddTransaction(ByVal accountId As Guid, ByVal amount As Decimal, ByVal category As String, Optional ByVal confirmed As Boolean = True)
        Dim ds As New AccountDS()
        Dim row = AccountTransactionBO.NewAccountTransactionRow(ds)
        row.account_id = accountId
        ' Type 1 marks an income and type 2 an outcome. A zero amount falls into type 2, and
        ' outcomes are passed in as negative amounts.
        row.transaction_type = CShort(If(amount > 0, 1, 2))
        row.transaction_date = New Date(2024, 5, 1)
        row.amount = amount
        row.category = category
        row.outcome_is_confirmed = confirmed
        ds.AccountTransaction.AddAccountTransactionRow(row)
        AccountTransactionBO.Update(ds)
    End Sub

    <Fact>
    Public Sub SummaryShowsTheGroupsAndKindsTheSettingsAskFor()
        Dim manprocId = Guid.NewGuid()
        ' The three accounts differ only by group: 1, 4 and 0. The second check below hides groups
        ' 4 and 0 while group 1 stays.
        Dim main = NewAccount(manprocId, 1), deposit = NewAccount(manprocId, 4), own = NewAccount(manprocId, 0)
        AddTransaction(main, 1000D, "Продажа имущества")
        AddTransaction(main, -30D, "Комиссия банка")
        AddTransaction(main, -200D, "Публикация", False)
        AddTransaction(deposit, 500D, "Задаток")
        AddTransaction(own, -50D, "Почта")

        ' With every switch on, all five transactions come back as rows, and only the deposit's
        ' income fills deposit_amount, with 500.
        Dim all = AccountTransactionBO.GetAccountSummary(manprocId, AccountSummarySettings.GetShowAllRowsSettings()).AccountingSummary
        Assert.Equal(5, all.Count)
        Assert.Equal(500D, all.Single(Function(r) Not r.Isdeposit_amountNull()).deposit_amount)

        ' The test expects these four switches together to remove the own-account postage, the
        ' deposit income, the unconfirmed publication and the bank commission, which leaves only
        ' the sale income.
        Dim settings = AccountSummarySettings.GetShowAllRowsSettings()
        settings.ShowManagerAccountGroup = False
        settings.ShowDepositAccountGroup = False
        settings.ShowUnacceptedOutcomes = False
        settings.ShowOutcomesOnBankCommision = False
        Assert.Equal({"Продажа имущества"}, AccountTransactionBO.GetAccountSummary(manprocId, settings).AccountingSummary.Select(Function(r) r.category).ToArray())

        ' Every transaction is dated a month before DateBegin, so with incomes hidden and the
        ' period limited, nothing is left.
        settings = AccountSummarySettings.GetShowAllRowsSettings()
        settings.ShowIncomes = False
        settings.ShowForAllTime = False
        settings.DateBegin = New Date(2024, 6, 1)
        Assert.Equal(0, AccountTransactionBO.GetAccountSummary(manprocId, settings).AccountingSummary.Count)
    End Sub

    <Fact>
    Public Sub SaleProceedsGoToTheDepositsByATransferOrAnOutcome()
        Dim manprocId = Guid.NewGuid()
        Dim main = NewAccount(manprocId, 1)
        Dim debtId = Guid.NewGuid()

        ' The sale income keeps the sold debt's id in sale_debtor_debt_id, which links the
        ' proceeds to that debt.
        Dim income = AccountTransactionBO.CreateNewIncomeForSaleObject(manprocId, main, 800.0, "Продажа права требования", debtId, True, False)
        Assert.Equal(800D, income.AccountTransaction.Single().amount)
        Assert.Equal(debtId, income.AccountTransaction(0).sale_debtor_debt_id)

        ' With no group 4 account in the procedure, the proceeds leave as a single outcome of
        ' −200.
        Dim outcome = AccountTransactionBO.CreateNewTransferForSaleObject(manprocId, main, 200.0, debtId, True, "", False)
        Assert.Equal(-200D, outcome.AccountTransaction.Single().amount)

        ' Once a group 4 account exists, the same call makes a pair: the outcome on the main
        ' account and an income of 200 on the deposit, tied together by a shared merge_id.
        Dim deposit = NewAccount(manprocId, 4)
        Dim transfer = AccountTransactionBO.CreateNewTransferForSaleObject(manprocId, main, 200.0, debtId, True, "", False).AccountTransaction
        Assert.Equal(2, transfer.Count)
        Assert.Equal(200D, transfer.Single(Function(r) r.account_id = deposit).amount)
        Assert.Equal(transfer(0).merge_id, transfer(1).merge_id)
    End Sub

    <Fact>
    Public Sub RepaymentCountsOnlyTheChangeOfAnEditedIncome()
        Dim manprocId = Guid.NewGuid()
        Dim debts As New DeptorsDebtDS()
        Dim debt = DeptorDebtsBO.NewDeptorsDebtRow(debts)
        debt.manproc_id = manprocId
        debt.DebitorName = "ООО «Должник должника»"
        debt.Summ = 1000.0
        debt.sum_repaid_debtor = 100.0
        debts.DeptorsDebt.AddDeptorsDebtRow(debt)
        DeptorDebtsBO.Create(debts)

        Dim income = AccountTransactionBO.CreateNewIncomeForSaleObject(manprocId, Guid.NewGuid(), 300.0, "Погашение", debt.ID, False, False)
        ' The second argument is the amount before the edit, so only the difference reaches the
        ' debt: 100 + (300 − 250) = 150 repaid, and GetCurrentSumm gives 1000 − 150 = 850.
        DeptorDebtsBO.UpdateDebtorDebtByAccountTransactionRow(income.AccountTransaction(0), 250D)

        Dim stored = DeptorDebtsBO.GetByID(debt.ID).DeptorsDebt(0)
        Assert.Equal(150.0, stored.sum_repaid_debtor)
        Assert.Equal(850.0, DeptorDebtsBO.GetCurrentSumm(stored))
    End Sub

End Class
