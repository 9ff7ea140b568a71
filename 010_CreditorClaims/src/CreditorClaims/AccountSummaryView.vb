' Builds the account summary for the current debtor: a summary table loaded through
' AccountTransactionBO and a two-row balance table computed from the system transactions of the
' current proceeding. Both load lazily. The summary loads on first read of DS_AccountingSummary,
' and the balances on first read of BalanceDataSource. That getter runs InitSystemAmounts,
' InitBalanceDataSource, UpdateDate and FillBalanceColumn in order, because each later step reads
' state the earlier ones set. Filter settings come from the current user's stored JSON or built-in
' defaults, and they set the period dates and the date cut-off for balances. ClearDataSource
' resets the cached data sets, account flags, starting balance and transactions, so the next read
' reloads them; it does not reset the settings or the operation dates.
Imports GARTARO.Domain
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
'''	<summary>
''' Класс представляет сводную информацию о учетной позиции должника
'''	</summary>
Public Class AccountSummaryView
    Inherits AccountViewBase

    Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub


    ''' <summary>
    ''' Reading this goes through DS_AccountingSummary, so the first read triggers the summary
    ''' query.
    ''' </summary>
    Public Overrides ReadOnly Property DataSource() As System.Data.DataTable
        Get
            Return DS_AccountingSummary.AccountingSummary
        End Get
    End Property

#Region "Settings"

    ''' <summary>
    ''' Stays at MinValue until UpdateDate runs with at least one system transaction, so
    ''' FirstOperationDate can return MinValue before balances are built.
    ''' </summary>
    Private _FirstOperationDate As DateTime = DateTime.MinValue

    ''' <summary>
    ''' Дата начала расчетов
    ''' </summary>
    Public ReadOnly Property FirstOperationDate As DateTime
        Get
            Return _FirstOperationDate.Date
        End Get
    End Property

    ''' <summary>
    ''' Stays at MaxValue until UpdateDate sets it, under the same condition as the first operation
    ''' date.
    ''' </summary>
    Private _LastOperationDate As DateTime = DateTime.MaxValue

    ''' <summary>
    ''' Дата последней операции учётной позиции должника
    ''' </summary>
    Public ReadOnly Property LastOperationDate As DateTime
        Get
            Return _LastOperationDate.Date
        End Get
    End Property

    ''' <summary>
    ''' Returns the later of the filter end date and the last operation date, unless the filter
    ''' covers all time; if the filter ends after the last operation, the filter end wins.
    ''' </summary>
    Public ReadOnly Property MaxOperationDate As DateTime
        Get
            If AccountsFilterSettings.ShowForAllTime = False AndAlso AccountsFilterSettings.DateEnd.Date > LastOperationDate Then
                Return AccountsFilterSettings.DateEnd.Date
            End If
            Return LastOperationDate
        End Get
    End Property

    ''' <summary>
    ''' Начальная дата периода для формирования документа
    ''' </summary>
    Public ReadOnly Property PeriodBegin() As DateTime
        Get
            ' All-time mode starts at the first operation, and an explicit filter begin comes
            ' next; otherwise the earlier of the first operation date and PeriodEnd is used, so
            ' the period never starts after it ends.
            If AccountsFilterSettings.ShowForAllTime Then Return FirstOperationDate
            If AccountsFilterSettings.DateBegin.HasValue Then Return AccountsFilterSettings.DateBegin.Value
            If FirstOperationDate<PeriodEnd Then Return FirstOperationDate
            Return PeriodEnd
        End Get
    End Property

    ''' <summary>
    ''' Конечная дата периода для формирования документа
    ''' </summary>
    Public ReadOnly Property PeriodEnd() As DateTime
        Get
            ' In all-time mode this is the last operation date, which UpdateDate keeps no earlier
            ' than today.
            If AccountsFilterSettings.ShowForAllTime Then Return LastOperationDate
            Return AccountsFilterSettings.DateEnd
        End Get
    End Property

#End Region

#Region "Balance"

    ''' <summary>
    ''' Nothing means not yet loaded; ClearDataSource sets it back to Nothing.
    ''' </summary>
    Private _DebtorStartingBalances As Decimal?

    ''' <summary>
    ''' Начальный остаток средств 
    ''' </summary>
    Public ReadOnly Property MortgageStartingBalances As Decimal
        Get
            ' Sums starting_balance over the debtor's deptor_account accounts, skipping null
            ' balances; for example, balances of 100 and null give 100. With no accounts the
            ' result is 0, and it is cached either way.
            If _DebtorStartingBalances.HasValue = False Then
                Dim ds = DeptorAccountBO.GetByDeptorIdAndAccountType(GARTAROState.DebtorID, DBCommon.AccountingTypeEnum.deptor_account)
                If ds.DeptorAccount.Count > 0 Then
                    _DebtorStartingBalances = CDec(ds.DeptorAccount.
                        Where(Function(x)
                                  Return x.Isstarting_balanceNull = False
                              End Function).Sum(Function(x) x.starting_balance))
                Else
                    _DebtorStartingBalances = 0
                End If
            End If
            Return _DebtorStartingBalances.Value
        End Get
    End Property

#End Region

#Region "Accounting"

    ''' <summary>
    ''' Row 0 holds balances from confirmed operations only, and row 1 holds balances from all
    ''' operations.
    ''' </summary>
    Private _BalanceDataSource As List(Of BalanceRow)

    Public ReadOnly Property BalanceDataSource As IList(Of BalanceRow)
        Get
            ' The order matters: UpdateDate and FillBalanceColumn read _SystemAmounts, and
            ' FillBalanceColumn also needs the two rows created by InitBalanceDataSource.
            If _BalanceDataSource Is Nothing Then
                Me.InitSystemAmounts()
                Me.InitBalanceDataSource()
                Me.UpdateDate()
                Me.FillBalanceColumn()
            End If
            Return _BalanceDataSource
        End Get
    End Property


    ''' <summary>
    ''' Kept in the order the query returns, which UpdateDate relies on when it takes the first and
    ''' last entries.
    ''' </summary>
    Private _SystemAmounts As List(Of AccountTransaction)

    Private _AccountsFilterSettings As AccountSummarySettings
    Public Property AccountsFilterSettings As AccountSummarySettings
        Get
            ' Loaded once from the user's stored settings; assigning a value replaces it without
            ' reloading.
            If _AccountsFilterSettings Is Nothing Then
                _AccountsFilterSettings =  GetAccountSummarySettingColumns()
            End If
            Return _AccountsFilterSettings
        End Get
        Set(value As AccountSummarySettings)
            _AccountsFilterSettings = value
        End Set
    End Property

    Private Sub InitSystemAmounts()
        Dim ds = AccountTransactionBO.GetSystemAmountsByManprocId(GARTAROState.ManProcId)

        _SystemAmounts = New List(Of AccountTransaction)

        For Each tr In ds.AccountTransaction
            Dim act As New AccountTransaction
            act._transactionId = tr.transaction_id
            act._accountId = tr.account_id
            ' The account group is read by column name; a null leaves _accountGroup at its enum
            ' default.
            Dim mp = tr.Item("_account_group")
            If (mp IsNot Nothing AndAlso mp IsNot DBNull.Value) Then act._accountGroup = CType(mp, AccountingGroupsEnum)
            act._transactionDate = tr.transaction_date.Date
            act._amount = tr.amount

            act._transactionType = tr.transaction_type

            ' Income rows take their confirmation from the income column and all other types from
            ' the outcome column; IsConfirmed later decides whether that stored flag is used.
            If act._transactionType = DBCommon.AccountingTypeEnum.income Then
                act.IsConfirmed = tr.income_is_confirmed
            Else
                act.IsConfirmed = tr.outcome_is_confirmed
            End If

            _SystemAmounts.Add(act)
        Next
    End Sub

    ''' <summary>
    ''' Takes the first and last transactions in list order, excluding transfer_in, rather than
    ''' searching for the earliest and latest dates. When there are no transactions at all, both
    ''' dates keep their initial values.
    ''' </summary>
    Private Sub UpdateDate()
        If _SystemAmounts IsNot Nothing AndAlso _SystemAmounts.Count>0 Then
            Dim filterSettings = Me.AccountsFilterSettings
            Dim first = _SystemAmounts.Where(Function(x)
                                                 Return x._transactionType <> DBCommon.AccountingTypeEnum.transfer_in
                                             End Function).
                FirstOrDefault
            If first IsNot Nothing Then
                _FirstOperationDate = first._transactionDate.Date
            Else
                ' If every transaction is a transfer_in, the first operation date falls back to
                ' today.
                _FirstOperationDate = DateTime.Now.Date
            End If
            Dim last = _SystemAmounts.Where(Function(x)
                                                Return x._transactionType <> DBCommon.AccountingTypeEnum.transfer_in
                                            End Function).LastOrDefault
            If last IsNot Nothing Then
                _LastOperationDate = last._transactionDate.Date
                ' The last operation date is never earlier than today, so an all-time period
                ' always reaches the current day.
                If _LastOperationDate < DateTime.Now.Date Then
                    _LastOperationDate = DateTime.Now.Date
                End If
            Else
                _LastOperationDate = DateTime.Now.Date
            End If
        End If

    End Sub

    Private Sub InitBalanceDataSource()
        _BalanceDataSource = New List(Of BalanceRow)
        ' FillBalanceColumn depends on exactly these two rows in this order: confirmed first, then
        ' the row including unconfirmed operations.
        _BalanceDataSource.Add(New BalanceRow With {.Name = "Остаток (подтвержденный документами)"})
        _BalanceDataSource.Add(New BalanceRow With {.Name = "с учетом неподтвержденных операций"})
    End Sub

    ''' <summary>
    ''' Перечитывает сводный отчет и пересчитывает остатки
    ''' </summary>
    Public Sub RefreshSummary()
        ' The summary is re-queried only in first-50-rows mode; otherwise the loaded data set is
        ' kept. The balances are recomputed in both cases.
        If AccountsFilterSettings.ShowFirst50Rows Then
            _DS_AccountingSummary = GetAccountSummary()
        End If
        FillBalanceColumn()
    End Sub

    ''' <summary>
    ''' Заполняет сводный отчет по учетной позиции
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FillBalanceColumn()
        ' Does nothing until BalanceDataSource has built the two rows, so RefreshSummary before
        ' that first read leaves balances unset.
        If _BalanceDataSource Is Nothing OrElse _BalanceDataSource.Count <> 2 Then Return
        Dim confirmedManagerBalance = _BalanceDataSource(0)
        Dim unconfirmedManagerBalance = _BalanceDataSource(1)        

        If _SystemAmounts Is Nothing Then Return

        Dim m_fullAccountActions As New Dictionary(Of AccountingGroupsEnum, Decimal)
        Dim m_confirmedActions As New Dictionary(Of AccountingGroupsEnum, Decimal)

        ' Both totals start the Mortgage group at the starting balance, so the mortgage figure is
        ' the starting balance plus mortgage transactions.
        m_fullAccountActions.Add(AccountingGroupsEnum.Mortgage, MortgageStartingBalances)
         
        m_confirmedActions.Add(AccountingGroupsEnum.Mortgage, MortgageStartingBalances)        

        ' Only an upper bound is applied, so balances are cumulative up to PeriodEnd. For example,
        ' with a starting balance of 100, a confirmed mortgage income of 50 and an unconfirmed one
        ' of 30, row 0 gets 150 and row 1 gets 180.
        For Each t In _SystemAmounts.
                Where(Function(x)
                          Return x._transactionDate <= PeriodEnd
                      End Function)
            
            AddAccountAction(m_fullAccountActions, t)
            
            If t.IsConfirmed Then AddAccountAction(m_confirmedActions, t)
        Next

        ' The all-operations totals go to row 1 and the confirmed totals to row 0.
        AddCalculatedAmounts(m_fullAccountActions, unconfirmedManagerBalance)
        AddCalculatedAmounts(m_confirmedActions, confirmedManagerBalance)

    End Sub

    Private Sub AddAccountAction(ByVal amounts As Dictionary(Of AccountingGroupsEnum, Decimal), ByVal tr As AccountTransaction)
        ' Amounts are added as stored, so the sign in the data decides whether a transaction
        ' raises or lowers its group total.
        If Not amounts.ContainsKey(tr._accountGroup) Then amounts.Add(tr._accountGroup, 0)
        amounts(tr._accountGroup) += tr._amount
    End Sub

    ''' <summary>
    ''' Each field is zeroed and then passed by reference to TryGetValue, which leaves it at 0 when
    ''' the group has no entries.
    ''' </summary>
    Private Sub AddCalculatedAmounts(ByVal amounts As Dictionary(Of AccountingGroupsEnum, Decimal), ByVal balance As BalanceRow)

        balance.CashBalanceValue = 0
        amounts.TryGetValue(AccountingGroupsEnum.Makings, balance.CashBalanceValue)

        balance.DebtorBalanceValue = 0
        amounts.TryGetValue(AccountingGroupsEnum.Debtor, balance.DebtorBalanceValue)

        balance.MakingsBalanceValue = 0
        amounts.TryGetValue(AccountingGroupsEnum.Deposit, balance.MakingsBalanceValue)

        balance.ManagerBalanceValue = 0
        amounts.TryGetValue(AccountingGroupsEnum.Manager, balance.ManagerBalanceValue)

        balance.MortgageBalanceValue = 0
        amounts.TryGetValue(AccountingGroupsEnum.Mortgage, balance.MortgageBalanceValue)

    End Sub

#End Region


    Private _DS_AccountingSummary As GALRIRIX.GARTARO.Data.InternalDS

    Public Property DS_AccountingSummary As GALRIRIX.GARTARO.Data.InternalDS
        Get
            CheckFirstLoading()
            If _DS_AccountingSummary Is Nothing Then
                _DS_AccountingSummary = GetAccountSummary()
            End If
            Return _DS_AccountingSummary
        End Get
        Set(value As GALRIRIX.GARTARO.Data.InternalDS)
            _DS_AccountingSummary = value
        End Set
    End Property

    Private Function GetAccountSummary() As GALRIRIX.GARTARO.Data.InternalDS
        ' The overrides below are applied to the result of Clone, not to AccountsFilterSettings
        ' itself.
        Dim settingCopy = AccountsFilterSettings.Clone()
        ' The show-all preset replaces the user's settings entirely when UseShowAllSettings is
        ' set.
        If (settingCopy.UseShowAllSettings) Then
            settingCopy = AccountSummarySettings.GetShowAllRowsSettings()
        End If
        ' When not limited to the first 50 rows, the query always covers all time, whatever the
        ' user's date range.
        If settingCopy.ShowFirst50Rows = False Then
            settingCopy.ShowForAllTime = True
        End If
        Dim res = AccountTransactionBO.GetAccountSummary(GARTAROState.ManProcId, settingCopy)
        FilterRows(res.AccountingSummary)
        Return res
    End Function

    ''' <summary>
    ''' Walks from the end so removing a row does not shift the rows still to be visited. Rows with
    ''' a deposit amount are dropped when the debtor has no deposit account; otherwise rows with a
    ''' pledge amount are dropped when there is no deptor_account account.
    ''' </summary>
    Private Sub FilterRows(res As InternalDS.AccountingSummaryDataTable)
        If HasMakingsAccount = False OrElse HasMortgageAccount = False Then
            For count = res.Count - 1 To 0 Step -1
                Dim row = res(count)
                If Not HasMakingsAccount AndAlso row.Isdeposit_amountNull = False Then
                    res.RemoveAccountingSummaryRow(row)
                ElseIf Not HasMortgageAccount AndAlso row.Ispledge_amountNull = False Then
                    res.RemoveAccountingSummaryRow(row)
                End If
            Next
        End If
    End Sub

    Public Overrides Sub ClearDataSource()
        _DS_AccountingSummary = Nothing
        _BalanceDataSource = Nothing
        _HasMakingsAccount = Nothing
        _HasMortgageAccount = Nothing
        _DebtorStartingBalances = Nothing
        _SystemAmounts = Nothing
    End Sub

    ''' <summary>
    ''' When the current user has stored JSON, dates are cut to midnight. With no user row or empty
    ''' JSON, every show flag is turned on and all-time, first-50-rows mode is used.
    ''' </summary>
    Friend Shared Function GetAccountSummarySettingColumns() As AccountSummarySettings
        Dim res As AccountSummarySettings = Nothing
        Dim ds = UserBO.GetById(Global.CreditorClaims.GartaroState.CurrentUser.Id)
        If ds.User.Count > 0 Then
            Dim row = ds.User(0)
            If row.Isaccount_summary_settingsNull = False AndAlso String.IsNullOrEmpty(row.account_summary_settings) = False Then
                res = Newtonsoft.Json.JsonConvert.DeserializeObject(Of AccountSummarySettings)(row.account_summary_settings)
                If res.DateBegin.HasValue Then
                    res.DateBegin = res.DateBegin.Value.Date
                End If
                res.DateEnd = res.DateEnd.Date
            End If
        End If
        If res Is Nothing Then
            res = New AccountSummarySettings
            res.ShowIncomes = True
            res.ShowOutcomes = True
            res.ShowOutcomesOnBankCommision = True
            res.ShowPaymentsWithoutBankCommision = True
            res.ShowUnacceptedOutcomes = True
            res.ShowManagerAccountGroup = True
            res.ShowDebtorAccountGroup = True
            res.ShowPledgeAccountGroup = True
            res.ShowDepositAccountGroup = True
            res.ShowForAllTime = True
            res.ShowFirst50Rows = True
        End If
        Return res
    End Function

    ''' <summary>
    ''' A flat copy of one transaction row used for the balance and date calculations.
    ''' </summary>
    Private Class AccountTransaction
        Public _transactionId As Guid
        Public _accountId As Guid
        Public _amount As Decimal
        Public _transactionDate As Date
        Public _transactionType As DBCommon.AccountingTypeEnum
        Public _accountGroup As AccountingGroupsEnum


        Private _IsConfirmed As Boolean
        Public Property IsConfirmed As Boolean
            Get
                ' Only deposit, deptor_account and income transactions use the stored flag; every
                ' other type counts as confirmed and so enters both balance rows.
                Select Case _transactionType
                    Case DBCommon.AccountingTypeEnum.deposit, DBCommon.AccountingTypeEnum.deptor_account, DBCommon.AccountingTypeEnum.income
                        Return _IsConfirmed
                End Select
                Return True
            End Get
            Set(value As Boolean)
                _IsConfirmed = value
            End Set
        End Property
    End Class

    Public Overrides ReadOnly Property IndexColumnName As String
        Get
            ' Rows of the summary table are identified by this column.
            Return "transaction_id"
        End Get
    End Property

    Public Overrides ReadOnly Property GARTAROFilterType As GALRIRIX.GARTARO.Data.BO.GARTAROFilterTypes
        Get
            Return GARTAROFilterTypes.Accounting
        End Get
    End Property

    Public Overrides ReadOnly Property FilterSpec As GALRIRIX.Filters.Interface.FilterItemsSpecs
        Get
            Return GALRIRIX.GARTARO.Data.FO.AccountingFO.FieldSpecs
        End Get
    End Property

  

    Public Overrides ReadOnly Property PredefinedFilters As IList
        Get
            ' A new empty list is returned on each read.
            Return New ArrayList
        End Get
    End Property

    Public Overrides ReadOnly Property SecondPredefinedFilters As IList
        Get
            ' A new empty list is returned on each read.
            Return New ArrayList
        End Get
    End Property

    ''' <summary>
    ''' Cached after the first lookup; ClearDataSource sets it back to Nothing.
    ''' </summary>
    Private _HasMortgageAccount As Boolean? = Nothing
    Public ReadOnly Property HasMortgageAccount As Boolean
        Get
            If _HasMortgageAccount.HasValue = False Then
                _HasMortgageAccount = HasAccount(GARTAROState.DebtorID, DBCommon.AccountingTypeEnum.deptor_account)
            End If
            Return _HasMortgageAccount.Value
        End Get
    End Property

    ''' <summary>
    ''' Cached after the first lookup; FilterRows uses this flag for the deposit rows.
    ''' </summary>
    Private _HasMakingsAccount As Boolean? = Nothing
    Public ReadOnly Property HasMakingsAccount As Boolean
        Get
            If _HasMakingsAccount.HasValue = False Then
                _HasMakingsAccount = HasAccount(GARTAROState.DebtorID, DBCommon.AccountingTypeEnum.deposit)
            End If
            Return _HasMakingsAccount.Value
        End Get
    End Property

    ''' <summary>
    ''' True when the debtor has at least one account of the given type.
    ''' </summary>
    Private Function HasAccount(debtorID As Guid, accountingType As DBCommon.AccountingTypeEnum) As Boolean
        Dim ds = GALRIRIX.GARTARO.Data.BO.DeptorAccountBO.GetByDeptorIdAndAccountType(debtorID, accountingType)
        Return ds.DeptorAccount.Count > 0
    End Function

End Class

''' <summary>
''' One row of the balance table; AddCalculatedAmounts fills the value fields and
''' InitBalanceDataSource sets the name.
''' </summary>
Public Class BalanceRow
    Public Property Name As String
    Public Property ManagerBalanceValue As Decimal
    Public Property DebtorBalanceValue As Decimal
    Public Property MakingsBalanceValue As Decimal
    Public Property MortgageBalanceValue As Decimal
    Public Property CashBalanceValue As Decimal
End Class

End Namespace
