' A dialog that spreads an entered payment sum over the open claims of one creditor queue,
' previews each claim's share, and on confirmation records the payment history and, if asked,
' account outcome transactions. The constructor stores the caller's claims, limit and datasets.
' Each edit of the date or sum runs ValidateInput and then RecalculateClaims, which filters the
' claims into _preview, resets _maxSum and has CreditorClaimBO fill each claim's SumToPaid.
' btnOk_Click hands that same _preview to DistributeClaimCurrent, may add transaction rows to
' _accountDS, and copies the new history rows into the caller's _registryDS, so the saved split is
' the one from the last successful preview.
Imports System.Text
Imports Interop.Datamart
Imports log4net
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.UIBase
Imports ClaimInfo = GALRIRIX.GARTARO.Data.ClaimInfo
Imports DBCommon = GALRIRIX.GARTARO.Data.DBCommon
Imports Padezh = GALRIRIX.GARTARO.Common.Padezh
Imports StringUtils = GALRIRIX.GARTARO.Common.StringUtils
Imports Util = GALRIRIX.GARTARO.Common.Util
Imports Validation = GALRIRIX.GARTARO.Common.Validation

Namespace CreditorClaims
Public Class DistributeSumForm

    ''' <summary>
    ''' Used by the text-changed handlers, which log failures instead of showing them to the user.
    ''' </summary>
    Private Shared log As ILog = LogManager.GetLogger(GetType(DistributeSumForm))
#Region "Поля формы"

    ''' <summary>
    ''' Queue, sub-queue and current flag build the title and messages; queue and sub-queue also
    ''' drive the late-history check.
    ''' </summary>
    Private _queue As Byte
    Private _subQueue As Byte
    Private _isCurrent As Boolean

    ''' <summary>
    ''' Full claim list from the caller; filtering always builds a new list, so this one keeps every
    ''' claim.
    ''' </summary>
    Private _claims As List(Of ClaimInfo)
    ''' <summary>
    ''' Claims filtered by status and date, each with SumToPaid set by the last recalculation; the
    ''' OK handler and transaction builder read it.
    ''' </summary>
    Private _preview As List(Of ClaimInfo)

    ''' <summary>
    ''' Upper bound for the entered sum: starts as the caller's total, then becomes the RestSum
    ''' total of the filtered claims.
    ''' </summary>
    Private _maxSum As Double = 0
    ''' <summary>
    ''' Caller's account dataset; new transaction rows are only added to it here, not saved.
    ''' </summary>
    Private _accountDS As AccountDS

    ''' <summary>
    ''' Caller's registry; CopyHistory appends the distribution history here so the caller can see
    ''' it.
    ''' </summary>
    Private _registryDS As CreditorRegistryDS
    Private _manProcId As Guid
    ''' <summary>
    ''' Result of the date checks alone, kept so the date handler can still refresh the limit when
    ''' the sum is invalid.
    ''' </summary>
    Private _isDateValid As Boolean = False
    ''' <summary>
    ''' {0} receives the distributed total and {1} the undistributed remainder.
    ''' </summary>
    Private _messageTemplate As String = "Внимание! Распределилась сумма в размере {0} руб." & ControlChars.NewLine & "Остался не распределённым остаток в размере {1} руб."

#End Region

    Public Sub New()
        MyBase.New()

        'Этот вызов является обязательным для конструктора форм Windows.
        InitializeComponent()

        'Добавьте все инициализирующие действия после вызова InitializeComponent().
        'GA
        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub


    ''' <summary>
    ''' The ByRef arguments are only read; the Decimal limit is stored as Double.
    ''' </summary>
    Public Sub New(ByRef claims As List(Of ClaimInfo), ByRef maxSum As Decimal, ByRef isCurrent As Boolean, ByVal queue As Byte, ByVal subQueue As Byte, ByVal accountData As AccountDS, ByVal registryData As CreditorRegistryDS, ByVal manProcId As Guid)
        ' Runs the default constructor first so the controls exist before the fields are set.
        Me.New()
        _queue = queue
        _subQueue = subQueue
        _claims = claims
        _maxSum = CDbl(maxSum)
        _isCurrent = isCurrent
        _accountDS = accountData
        _registryDS = registryData
        _manProcId = manProcId
    End Sub

    Private Sub DistributeSumForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Appends the queue name in the case form given by Padezh.A to the window title.
            Me.Text &= " " & StringUtils.RegistryQueueName(_queue, _subQueue, _isCurrent, Padezh.A)

            ' With no claims or a zero total the OK button stays disabled and the date and sum
            ' fields are left empty.
            If _claims.Count = 0 Then
                Alert.Info(Me, "Требований по " & StringUtils.CreditorQueueName(_queue, _subQueue, _isCurrent, Padezh.A) & " не найдено.")
                Me.btnOk.Enabled = False
            ElseIf CDec(_maxSum) = 0D Then
                Alert.Info(Me, "Общая сумма требований по " & StringUtils.CreditorQueueName(_queue, _subQueue, _isCurrent, Padezh.A) & " равна нулю.")
                Me.btnOk.Enabled = False
            Else
                ' Setting these texts raises the TextChanged handlers, so validation and preview
                ' run as soon as the form opens.
                Me.mtbDatePaid.Text = Util.GetDate(System.DateTime.Now, Util.DateFormat.A)
                Me.txtSum.Text = Util.FormatCurrency(0.0)
            End If

            ' The limit label is shown even when OK is disabled.
            Me.lblLimitNote.Text = Util.FormatCurrency(_maxSum)
            Me.cmbDebtorAccount.DataSource = Me.GetAccountItems()
        Catch ex As Exception
            ' Any failure while loading reports the error and closes the dialog.
            Alert.ShowErrorBox(ex)
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Обновление предпросмотра
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RecalculateClaims()
        ''' Собираем нужные требования
        Me.ctlPreview.Items.Clear()

        ' Rebuilds the preview from the current date and sum: filters claims, resets the limit,
        ' lets the business object compute each share and lists the rows.
        Dim sum As Double = Util.ParseCurrency(Me.txtSum.Text)
        Dim datePaid As Date = Util.ParseDate(Me.mtbDatePaid.Text, Util.DateFormat.A)

        ' Only claims with Status 0 that were filed on or before the payment date take part; for a
        ' payment dated the 10th, a claim filed on the 12th is left out.
        Me._preview = _claims.Where(Function(c) c.Status = 0 AndAlso c.DateIn <= datePaid).ToList

        ' The limit follows the filtered claims, e.g. remaining sums of 300 and 200 give 500,
        ' which the next ValidateInput checks against.
        _maxSum = CDbl(Me._preview.Sum(Function(c) c.RestSum))

        ' Fills SumToPaid on each claim in _preview; the list rows and the OK handler both read
        ' these values.
        CreditorClaimBO.CalculatePaidSumForDemands(Me._preview, CType(sum, Decimal))
        Me.lblLimitNote.Text = Util.FormatCurrency(_maxSum)
        'Заполняем ListView
        Dim total As Decimal = 0D
        For Each claim As ClaimInfo In Me._preview
            'Строка требования
            If claim.RestSum <> 0D AndAlso claim.DateIn <= datePaid Then
                Dim item = Me.ctlPreview.Items.Add(claim.Name)
                item.SubItems.Add(claim.GetPaidPercentString())
                item.SubItems.Add(Util.FormatCurrency(claim.SumToPaid))
                ' Each share is rounded to kopecks before summing, so the total matches what the
                ' list shows.
                total += Decimal.Round(claim.SumToPaid, 2)
            End If
        Next

        ' Shows the undistributed remainder only when the entered sum exceeds the listed total,
        ' e.g. 1000.00 entered and 999.99 listed gives a remainder of 0.01.
        If sum > CDbl(total) Then
            Dim rest = Decimal.Round(CType(sum, Decimal) - total, 2)
            Me.lblDifferentPaid.Visible = True
            Me.lblDifferentPaid.Text = String.Format(Me._messageTemplate, Util.FormatCurrency(total), Util.FormatCurrency(rest))
        Else
            Me.lblDifferentPaid.Visible = False
        End If
        ' Shows a warning when this queue has history entries later than the chosen payment date.
        Dim hasLateClaims As Boolean = CreditorClaimHistoryBO.HasHistoryAfterDateByQueue(Me._manProcId, Me._queue, Me._subQueue, datePaid)
        Me.lblHasLateClaims.Visible = hasLateClaims
    End Sub

    ''' <summary>
    ''' Checks the date and then the sum; returns True only when both pass, and the handlers use
    ''' that to enable OK.
    ''' </summary>
    Private Function ValidateInput() As Boolean
        Dim context As Validation.ValidationContext = New Validation.ValidationContext(Me.tipValidation)

        context.ValidateRequired(Me.mtbDatePaid)
        context.ValidateDate(Me.mtbDatePaid, False)

        ' Read between the date and sum checks, so a bad sum does not clear it.
        Me._isDateValid = context.Validated
        context.ValidateRequired(Me.txtSum, -1, False)
        ' The sum must lie between 0.01 and the limit left by the previous recalculation, so after
        ' a date change it is checked against the earlier date's limit.
        context.ValidateCurrency(Me.txtSum, 0.01, Me._maxSum)

        Return context.Validated
    End Function

    ''' <summary>
    ''' On a valid date and sum the full preview is rebuilt; with only the date valid, the filter
    ''' and limit are still refreshed so the limit label follows the date.
    ''' </summary>
    Private Sub mtbDatePaid_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mtbDatePaid.TextChanged
        Try
            Me.btnOk.Enabled = Me.ValidateInput()

            If Me.btnOk.Enabled Then
                Me.RecalculateClaims()
            Else
                Me.ctlPreview.Items.Clear()

                If Me._isDateValid Then
                    Dim datePaid As Date = Util.ParseDate(Me.mtbDatePaid.Text, Util.DateFormat.A)
                    Me._preview = _claims.Where(Function(c) c.Status = 0 AndAlso c.DateIn <= datePaid).ToList

                    _maxSum = CDbl(Me._preview.Sum(Function(c) c.RestSum))
                    Me.lblLimitNote.Text = Util.FormatCurrency(_maxSum)
                End If
            End If
        Catch ex As Exception
            log.Error("Error", ex)
        End Try
    End Sub

    ''' <summary>
    ''' When the masked date is still blank, the caret is moved to the start; BeginInvoke defers
    ''' this until the focus change has finished.
    ''' </summary>
    Private Sub mtbDatePaid_Enter(ByVal box As MaskedTextBox, ByVal e As System.EventArgs) Handles mtbDatePaid.Enter
        If box.Text = "  .  ." Then
            Me.BeginInvoke(New MethodInvoker(Sub() box.Select(0, 0)))
        End If
    End Sub

    ''' <summary>
    ''' Unlike the date handler, an invalid sum only clears the preview and leaves the limit as it
    ''' was.
    ''' </summary>
    Private Sub txtSum_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSum.TextChanged
        Try
            Me.btnOk.Enabled = Me.ValidateInput()

            If Me.btnOk.Enabled Then
                Me.RecalculateClaims()
            Else
                Me.ctlPreview.Items.Clear()
            End If
        Catch ex As Exception
            log.Error("Error", ex)
            Me.ctlPreview.Items.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Records the distribution, optionally creates outcome transactions, and passes the new
    ''' history to the caller's registry.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            Try
                Dim sum As Double = Util.ParseCurrency(Me.txtSum.Text)
                Dim datePaid As Date = Util.ParseDate(Me.mtbDatePaid.Text, Util.DateFormat.A)
                ' Distributes over the claims and shares from the last preview, with the entered
                ' comment, and returns a registry holding the resulting history rows.
                Dim ret As CreditorRegistryDS = CreditorClaimBO.DistributeClaimCurrent(True, Me._preview, sum, datePaid, Me.txtComment.Text)

                ' With no history rows produced, nothing is created or copied.
                If ret.CreditorClaimHistory.Count > 0 Then
                    'Расход
                    If Me.cbCreateOutcome.Checked Then
                        ' On cancel, DialogResult None keeps the form open, and no transactions
                        ' are made and no history is copied to the caller.
                        If Not Alert.OkCancel(Me, Me.GetOutcomeConfirmText()) Then
                            Me.DialogResult = Windows.Forms.DialogResult.None
                            Exit Sub
                        End If

                        ' Builds the transactions before copying history, because it writes
                        ' outcome_id into the history rows that are copied next.
                        CreateOutcomeTransactions(ret, datePaid)
                        Me.SendOutcomeStatistic()
                    End If

                    'Наружному интерфейсу
                    CopyHistory(ret)
                End If
            Finally
                Me.Cursor = Cursors.Default
            End Try
        Catch ex As Exception
            ' On any error the form stays open and shows the error.
            Me.DialogResult = Windows.Forms.DialogResult.None
            Alert.ShowErrorBox(ex)
        End Try
    End Sub

#Region "Транзакция расходов со счетов"

    ''' <summary>
    ''' Sends the statistic only when the chosen item is the cash entry or a debtor account whose
    ''' account_type is not 1.
    ''' </summary>
    Private Sub SendOutcomeStatistic()
        Dim accountItem As DebtorAccountItem = CType(Me.cmbDebtorAccount.SelectedItem, DebtorAccountItem)
        If accountItem.DebtorAccount Is Nothing OrElse accountItem.DebtorAccount.account_type <> 1 Then
            DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.SpecialAccount_Outcome)
        End If

    End Sub

    ''' <summary>
    ''' Перенести записи истории погашения
    ''' </summary>
    ''' <param name="registry"></param>
    ''' <remarks></remarks>
    Private Sub CopyHistory(ByVal registry As CreditorRegistryDS)
        ' Rows are copied through ItemArray into new rows, since a DataRow can belong to only one
        ' table.
        For Each historyRow As CreditorRegistryDS.CreditorClaimHistoryRow In registry.CreditorClaimHistory
            Dim newRow As CreditorRegistryDS.CreditorClaimHistoryRow = Me._registryDS.CreditorClaimHistory.NewCreditorClaimHistoryRow()
            newRow.ItemArray = historyRow.ItemArray
            Me._registryDS.CreditorClaimHistory.AddCreditorClaimHistoryRow(newRow)
        Next
    End Sub

    ''' <summary>
    ''' Сформировать расходы по счетам
    ''' </summary>
    ''' <param name="registry"></param>
    ''' <param name="datePaid"></param>
    ''' <remarks></remarks>
    Private Sub CreateOutcomeTransactions(ByVal registry As CreditorRegistryDS, ByVal datePaid As Date)
        ' For each claim with a nonzero share, adds an outcome row to _accountDS, turns it into a
        ' transfer pair in some cases, and links it to the claim's history row.
        Dim accountItem As DebtorAccountItem = CType(cmbDebtorAccount.SelectedItem, DebtorAccountItem)

        Dim accounts As AccountDS.AccountDataTable = AccountBO.GetAll(Me._manProcId).Account
        ' The account with account_group 0 is used as the main account for transfers.
        Dim mainAccount As AccountDS.AccountRow = accounts.FirstOrDefault(Function(am) am.Isaccount_groupNull() = False AndAlso am.account_group.Equals(0))
        ' The manager's name is later found in claim names to tell which claims belong to the
        ' manager.
        Dim managerName As String = ManagerBO.GetManagerName(ManagerProcedureBO.GetByManProcId(Me._manProcId).ManagerProcedure(0).manager_id, False, Nothing, False)

        For Each claim In Me._preview
            If claim.SumToPaid = 0D Then
                Continue For
            End If

            ' Loads the claim into the registry so its queue, commitment and transaction link can
            ' be read.
            CreditorClaimBO.GetById(claim.ClaimID, registry, Nothing)
            Dim claimRow As CreditorRegistryDS.CreditorClaimRow = registry.CreditorClaim.FirstOrDefault(Function(cc) cc.claim_id = claim.ClaimID)
            Dim row As AccountDS.AccountTransactionRow = AccountTransactionBO.NewAccountTransactionRow(Me._accountDS)
            ' The outcome amount is written as a negative currency string, e.g. 1 500,00 becomes
            ' "-1 500,00".
            DBCommon.SetDbValue(row, "amount", "-" & Util.FormatCurrency(claim.SumToPaid), DBCommon.DBTypeEnum.C)
            row.notes = Me.txtComment.Text
            row.payment_date = datePaid
            row.transaction_date = datePaid

            'задаем статью расхода
            Dim isCurrentClaim As Boolean = ((claimRow._queue >= 11) AndAlso (claimRow._queue <= 15))

            ' Queues 11 to 15 count as current and map to queues 1 to 5 by subtracting 10, e.g. 12
            ' gives "второй"; queues 1 to 3 use their own number; any other queue leaves the
            ' category unset.
            If isCurrentClaim Then
                If Not String.IsNullOrEmpty(claimRow.commitment) Then
                    row.category = claimRow.commitment
                Else
                    row.category = Me.GetCategoryName(claimRow._queue - 10, isCurrentClaim)
                End If

                row.subcategory = Me.GetCategoryName(claimRow._queue - 10, isCurrentClaim)

            ElseIf (claimRow._queue >= 1) AndAlso (claimRow._queue <= 3) Then
                row.category = Me.GetCategoryName(claimRow._queue, isCurrentClaim)
                row.subcategory = Me.GetCategoryName(claimRow._queue, isCurrentClaim)
            End If

            ' A claim with no linked source transaction gets an ordinary outcome of type 2 from
            ' the selected account and, if one is paired, the debtor account.
            If claimRow.Istransaction_idNull OrElse claimRow.transaction_id.Equals(Guid.Empty) Then

                row.transaction_type = 2

                row.payer = claim.CreditorName

                row.account_id = accountItem.Account.account_id

                If accountItem.DebtorAccount IsNot Nothing Then
                    row.deptor_account_id = accountItem.DebtorAccount.deptor_account_id
                End If
            End If

            ' Each row gets a fresh id, and the history row is later pointed at it.
            row.transaction_id = System.Guid.NewGuid()
            row.cur_claim_id = claim.ClaimID

            AccessInspector.SetRowAuthor(row, GartaroState.CurrentUser, True, GartaroState.CurrentUser)

            _accountDS.AccountTransaction.AddAccountTransactionRow(row)
            ' проверяем надо ли делать перенос ДС

            If Not claimRow.Istransaction_idNull AndAlso Not claimRow.transaction_id.Equals(Guid.Empty) Then

                ' When the claim links to a transaction that still exists, it may need a transfer
                ' pair instead of a plain outcome.
                If AccountTransactionBO.GetById(claimRow.transaction_id, Nothing).AccountTransaction.Count > 0 Then

                    Dim sourceTransaction As AccountDS.AccountTransactionRow = AccountTransactionBO.GetById(claimRow.transaction_id, Nothing).AccountTransaction(0)
                    Dim isManagerClaim As Boolean = claim.Name.Contains(managerName)
                    ' A transfer pair is made only when the source transaction sits on the main
                    ' account and the claim name contains the manager's name.
                    If mainAccount IsNot Nothing AndAlso sourceTransaction.account_id.Equals(mainAccount.account_id) And isManagerClaim = True Then
                        Dim mergeId As Guid = Guid.NewGuid()
                        row.merge_id = mergeId
                        Dim transferRow As AccountDS.AccountTransactionRow = Me._accountDS.AccountTransaction.NewAccountTransactionRow()
                        transferRow.transaction_id = Guid.NewGuid()
                        'В примечание дописывается "перенос д/с создан из погашения текущего требования"
                        If row.IsnotesNull = False AndAlso Not row.notes.Equals(String.Empty) Then
                            row.notes += ", перенос д/с создан из погашения текущего требования"
                        Else
                            row.notes = "Перенос д/с создан из погашения текущего требования"
                        End If

                        transferRow.transaction_date = row.transaction_date

                        ' Still negative here, so the transfer row carries the outflow from the
                        ' selected account.
                        transferRow.amount = row.amount

                        AccessInspector.SetRowAuthor(transferRow, GartaroState.CurrentUser, True, GartaroState.CurrentUser)

                        transferRow.payment_date = row.payment_date

                        transferRow.date_created = row.date_created

                        transferRow.merge_id = row.merge_id

                        transferRow.category = row.category
                        transferRow.subcategory = row.subcategory

                        transferRow.notes = row.notes

                        ' Both rows become type 3 and share merge_id, which ties them into one
                        ' transfer.
                        transferRow.transaction_type = 3

                        row.transaction_type = 3

                        transferRow.cur_claim_id = claim.ClaimID
                        transferRow.account_id = accountItem.Account.account_id

                        ' The original row is reset to the positive share and moved to the main
                        ' account, e.g. a share of 1500 gives -1500 on the selected account and
                        ' +1500 on the main one.
                        DBCommon.SetDbValue(row, "amount", CStr(Decimal.Parse(Util.FormatCurrency(claim.SumToPaid))), DBCommon.DBTypeEnum.C)
                        If mainAccount IsNot Nothing Then
                            row.account_id = mainAccount.account_id
                        End If
                        _accountDS.AccountTransaction.AddAccountTransactionRow(transferRow)

                    End If

                End If

                ' If no transfer was made and the type is still unset, the row is finished as an
                ' ordinary outcome from the selected account.
                If row.Istransaction_typeNull Then
                    row.transaction_type = 2

                    row.account_id = accountItem.Account.account_id

                    If accountItem.DebtorAccount IsNot Nothing Then
                        row.deptor_account_id = accountItem.DebtorAccount.deptor_account_id
                    End If
                End If
            End If
            'Нужно связать операцию по ДС с историей в погашении 
            'пробегаем по истории соответствующего требования
            Dim historyRow As CreditorRegistryDS.CreditorClaimHistoryRow = registry.CreditorClaimHistory.FirstOrDefault(Function(oc) oc.claim_id = claim.ClaimID)
            ' Only the first history row for the claim is linked to the outcome row.
            If historyRow IsNot Nothing Then
                historyRow.outcome_id = row.transaction_id
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds the category text from a queue number 1 to 5 used as an index into the ordinal names;
    ''' a number outside that range throws IndexOutOfRangeException.
    ''' </summary>
    Private Function GetCategoryName(ByVal queue As Integer, ByVal isCurrentClaim As Boolean) As String
        Dim result As String
        Dim names() As String = {"первой", "второй", "третьей", "четвёртой", "пятой"}
        If isCurrentClaim Then
            result = String.Format("Погашение текущего требований {0} очереди", names(queue - 1))
        Else
            result = String.Format("Погашение требовния {0} очереди", names(queue - 1))
        End If
        Return result
    End Function

    ''' <summary>
    ''' Выбор счета
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cbCreateOutcome_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbCreateOutcome.CheckedChanged
        ' The account can be chosen only while outcome creation is requested.
        Me.cmbDebtorAccount.Enabled = Me.cbCreateOutcome.Checked
    End Sub

    Private Function GetOutcomeConfirmText() As String
        Dim message As New StringBuilder
        ' The total is the sum of SumToPaid over the preview claims, in #,#.00 format.
        message.AppendFormat("Будут созданы записи расходов в подразделе Движение средств на общую сумму {0:#,#.00} рублей", Me._preview.Sum(Function(m) m.SumToPaid))
        message.Append(ControlChars.NewLine)
        message.Append("Все расходы не подтверждены платежным документом!")

        Return message.ToString()
    End Function

    ''' <summary>
    ''' The call order sets the combo order: debtor accounts for groups 1, 3 and 4 first, then the
    ''' single cash entry for group 2.
    ''' </summary>
    Private Function GetAccountItems() As List(Of DebtorAccountItem)
        Dim items As New List(Of DebtorAccountItem)
        Dim accounts As List(Of AccountDS.AccountRow) = AccountBO.GetAll(Me._manProcId).Account.ToList()
        Dim debtorAccounts As List(Of DeptorAccountDS.DeptorAccountRow) = DeptorAccountBO.GetByManprocIdWithContactInfo(Me._manProcId).DeptorAccount.ToList()

        AddAccountItems(items, accounts, debtorAccounts, 1)
        AddAccountItems(items, accounts, debtorAccounts, 3)
        AddAccountItems(items, accounts, debtorAccounts, 4)
        AddAccountItems(items, accounts, debtorAccounts, 2)

        Return items
    End Function

    Private Sub AddAccountItems(ByVal items As List(Of DebtorAccountItem), ByVal accounts As List(Of AccountDS.AccountRow), ByVal debtorAccounts As List(Of DeptorAccountDS.DeptorAccountRow), ByVal accountGroup As Long)
        ' Uses the first account in the requested group; if none exists, nothing is added for that
        ' group.
        Dim account = accounts.FirstOrDefault(Function(a) Not a.Isaccount_groupNull AndAlso a.account_group = accountGroup)

        If account IsNot Nothing Then
            Select Case accountGroup
                Case 2
                    items.Add(New DebtorAccountItem(Nothing, account))
                Case 1
                    For Each debtorAccount As DeptorAccountDS.DeptorAccountRow In debtorAccounts.Where(Function(d) d.account_type = 1)
                        items.Add(New DebtorAccountItem(debtorAccount, account))
                    Next
                Case 3
                    For Each debtorAccount As DeptorAccountDS.DeptorAccountRow In debtorAccounts.Where(Function(d) d.account_type = 3)
                        items.Add(New DebtorAccountItem(debtorAccount, account))
                    Next
                Case 4
                    ' Group 4 pairs with debtor accounts of account_type 2, not 4.
                    For Each debtorAccount As DeptorAccountDS.DeptorAccountRow In debtorAccounts.Where(Function(d) d.account_type = 2)
                        items.Add(New DebtorAccountItem(debtorAccount, account))
                    Next
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Pairs an account with an optional debtor account; a missing debtor account stands for cash,
    ''' and ToString gives the combo text.
    ''' </summary>
    Private Class DebtorAccountItem
        Public Property DebtorAccount As DeptorAccountDS.DeptorAccountRow
        Public Property Account As AccountDS.AccountRow
        Public Sub New(ByVal debtorAccount As DeptorAccountDS.DeptorAccountRow, ByVal account As AccountDS.AccountRow)
            MyBase.New()
            Me.DebtorAccount = debtorAccount
            Me.Account = account
        End Sub

        ''' <summary>
        ''' Cash shows a fixed label; otherwise bank name and account number, with the type and a
        ''' closed or blocked note in brackets, closed taking precedence.
        ''' </summary>
        Public Overrides Function ToString() As String
            If Me.DebtorAccount Is Nothing Then
                Return "Касса"
            End If

            Dim format As String = String.Empty

            Select Case Me.DebtorAccount.account_type
                Case 1
                    format = "{0} {1} (Основной"
                Case 2
                    format = "{0} {1} (Задатки"
                Case 3
                    format = "{0} {1} (Залоговый"
            End Select

            If Me.DebtorAccount.Isis_closeNull = False AndAlso Me.DebtorAccount.is_close Then
                format &= ", закрыт)"
            ElseIf Me.DebtorAccount.Isis_blockedNull = False AndAlso Me.DebtorAccount.is_blocked Then
                format &= ", заблокирован)"
            Else
                format &= ")"
            End If

            Return String.Format(format, Me.DebtorAccount.bank_fullname, Me.DebtorAccount.account)
        End Function
    End Class

#End Region

End Class
End Namespace
