' Drives the creditor claim registry screen: it decides which claim commands are enabled,
' dispatches them, and runs the dialogs and data-layer calls behind each one. DoCommand first asks
' EnabledCommand, so a disabled command does nothing. Each handler that changes data ends by
' issuing "Refresh", which re-enters DoCommand and reaches the base class through RefreshGrid.
' Queues travel as byte codes 11 to 15, meaning the first to fifth queue. Handlers read the
' current or selected rows from GARTAROState, and in enterprise mode the create, move and delete
' paths check the user's permission before doing anything.
Imports GALRIRIX.GARTARO.Data, GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.Common.UI.Base
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data.CreditorRegistryDS
Imports GALRIRIX.GARTARO.Data.AccountDS
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS

Namespace CreditorClaims

Public Class CreditorClaimController
    Inherits RegistryCurController

    ''' <summary>
    ''' Read only by RefreshGrid, which goes through it before delegating, so it must be assigned
    ''' before a refresh runs.
    ''' </summary>
    Public ClaimList As RegistryClaimCurViewState = Nothing

    ''' <summary>
    ''' Holds the most recently built controller: the constructor and Initialize both overwrite it,
    ''' and the shared property exposes it.
    ''' </summary>
    Private Shared _instance As CreditorClaimController = Nothing

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        _instance = Me
    End Sub

    ''' <summary>
    ''' Nothing when the grid's current row is not a creditor claim row; callers that open forms
    ''' check for that, while EnabledCommand relies on IsSingle having passed.
    ''' </summary>
    Private ReadOnly Property ClaimRow() As CreditorRegistryDS.CreditorClaimRow
        Get
            Return TryCast(GARTAROState.CurrentRow, CreditorRegistryDS.CreditorClaimRow)
        End Get
    End Property

    Public Shared Property RegistryClaimCurControllerInstance() As CreditorClaimController
        Get
            Return _instance
        End Get
        Set(ByVal Value As CreditorClaimController)
            _instance = Value
        End Set
    End Property

    Public Shared Sub Initialize(ByVal view As IView)
        _instance = New CreditorClaimController(view)
    End Sub
    Public Overrides Sub DoCommand(ByVal commandName As String, ByVal parameter As Object)
        MyBase.DoCommand(commandName, parameter)
    End Sub
    ''' <summary>
    ''' Every command handled here needs a selected procedure. Property and clone commands need
    ''' exactly one row, and delete needs any selection. A move command is disabled when the single
    ''' claim already sits in its target queue; for example, a claim with _queue 13 cannot be moved
    ''' to the third queue. AndAlso ensures that ClaimRow is read only after IsSingle holds. Unknown
    ''' commands, including "Refresh" and "DClick", are left to the base class.
    ''' </summary>
    Public Overrides Function EnabledCommand(ByVal commandName As String) As Boolean
        Dim isEnabled As Boolean = GARTAROState.IsProcedureSelected
        Select Case commandName
            Case "NewClaimMenu", "BInsert"
                Return isEnabled
            Case "ClaimProps", "BEnter"
                isEnabled = isEnabled AndAlso GARTAROState.IsSingle
                Return isEnabled
            Case "DelClaim", "BDelete"
                isEnabled = isEnabled AndAlso GARTAROState.IsHasSelection
                Return isEnabled
            Case "CloneClaim"
                isEnabled = isEnabled AndAlso GARTAROState.IsSingle
                Return isEnabled
            Case "MoveClaimToFirstQueue"
                isEnabled = isEnabled AndAlso GARTAROState.IsSingle AndAlso Me.ClaimRow._queue <> 11
                Return isEnabled
            Case "MoveClaimToSecondQueue"
                isEnabled = isEnabled AndAlso GARTAROState.IsSingle AndAlso Me.ClaimRow._queue <> 12
                Return isEnabled
            Case "MoveClaimToThirdQueue"
                isEnabled = isEnabled AndAlso GARTAROState.IsSingle AndAlso Me.ClaimRow._queue <> 13
                Return isEnabled
            Case "MoveClaimToFourthQueue"
                isEnabled = isEnabled AndAlso GARTAROState.IsSingle AndAlso Me.ClaimRow._queue <> 14
                Return isEnabled
            Case "MoveClaimToFifthQueue"
                isEnabled = isEnabled AndAlso GARTAROState.IsSingle AndAlso Me.ClaimRow._queue <> 15
                Return isEnabled
            Case Else
                Return MyBase.EnabledCommand(commandName)
        End Select
    End Function
    ''' <summary>
    ''' Entry point for menu, toolbar and grid commands. A disabled command returns before the
    ''' cursor changes. The Finally block always restores the default cursor. Any exception from a
    ''' handler is shown in an error box instead of propagating.
    ''' </summary>
    Public Overrides Sub DoCommand(ByVal commandName As String)

        If Not Me.EnabledCommand(commandName) Then
            Return
        End If

        GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
        Try
            Select Case commandName
                Case "NewClaimMenu" : Me.ShowQueueSelect()
                ' BInsert is the toolbar shortcut for a new first-queue claim (code 11).
                Case "NewClaim1", "BInsert" : Me.AddNewClaim(11)
                Case "NewClaim2" : Me.AddNewClaim(12)
                Case "NewClaim3" : Me.AddNewClaim(13)
                Case "NewClaim4" : Me.AddNewClaim(14)
                Case "NewClaim5" : Me.AddNewClaim(15)
                Case "ClaimProps", "DClick", "BEnter" : Me.ShowClaimProps()
                Case "Refresh" : Me.RefreshGrid()
                Case "DelClaim", "BDelete" : Me.DeleteClaims()
                Case "CloneClaim" : Me.CloneClaim()
                Case "MoveClaimToFirstQueue" : Me.MoveClaimToQueue(11)
                Case "MoveClaimToSecondQueue" : Me.MoveClaimToQueue(12)
                Case "MoveClaimToThirdQueue" : Me.MoveClaimToQueue(13)
                Case "MoveClaimToFourthQueue" : Me.MoveClaimToQueue(14)
                Case "MoveClaimToFifthQueue" : Me.MoveClaimToQueue(15)

                Case Else
                    ' Distribution commands are recognised by name and turned into a queue code
                    ' from their last character. For example, a name ending in "4" gives "14" and
                    ' then byte 14. A non-digit ending makes Convert.ToByte throw, and the Catch
                    ' below reports that error.
                    If RegistryMenuNames.DistributeClaimNames.Any(Function(name) name = commandName) Then
                        Dim queue As Byte = Convert.ToByte(Me.GetQueueCode(commandName))
                        Me.CreateClaim(queue)
                    Else
                        MyBase.DoCommand(commandName)
                    End If

            End Select
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        Finally
            GAppContext.Instance.MainForm.Cursor = Cursors.Default
        End Try

    End Sub


    ''' <summary>
    ''' Loads the procedure's claims for the given queue, computes the distribution rows and their
    ''' total, and lets DistributeSumForm fill the empty accounts and history datasets it is given.
    ''' After OK, history rows are created first. Transactions are saved only if the form produced
    ''' any, and only then are the history rows updated with outcome ids. Cancel saves nothing and
    ''' skips the refresh.
    ''' </summary>
    Public Sub CreateClaim(ByVal queue As Byte)

        'Проверка прав доступа
        If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, Me.GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        Dim oClaims As New CreditorRegistryDS

        CreditorClaimBO.GetList(Me.GARTAROState.ManProcId, queue, 0, oClaims, False, Nothing)

        ' Starts at zero and is passed to the calculation, and then on to the form as the amount
        ' to distribute.
        Dim totalSum As Decimal

        Dim oList As List(Of ClaimInfo) = CreditorClaimBO.CalculateForDistributeClaim(oClaims, totalSum)

        Dim accounts As New AccountDS
        Dim history As New CreditorRegistryDS

        Dim oForm As New DistributeSumForm(oList, totalSum, Me.GARTAROState.IsBuilderDeptor, queue, 0, accounts, history, Me.GARTAROState.ManProcId)
        If oForm.ShowDialog() = DialogResult.OK Then
            If (history.CreditorClaimHistory.Count > 0) Then
                CreditorClaimHistoryBO.Create(history)
            End If
            If accounts.AccountTransaction.Count > 0 Then
                AccountTransactionBO.Update(accounts)
                CreditorClaimHistoryBO.UpdateOutcomeIdInHistoryDS(history)
            End If
            DoCommand("Refresh")
        End If
    End Sub

    'Обработчик кнопки вставки из меню
    Private Sub ShowQueueSelect()
        'Проверка прав доступа
        If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, Me.GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        ' Shown modeless, so control returns at once and no refresh happens here.
        Dim oForm As New QueueSelectForm(Me.GARTAROState.ManProcId, Me.GARTAROState.IsPhysicalDeptor)

        oForm.Show(Me.GARTAROState.MainForm)

    End Sub

    ''' <summary>
    ''' Keeps only the last character of the name and prefixes "1". For example, "...5" gives "15",
    ''' so this only works for commands whose names end in a digit from 1 to 5.
    ''' </summary>
    Public Function GetQueueCode(ByVal commandName As String) As String
        Return "1" & commandName.Last()
    End Function

    'Обработчик обновления грида
    Private Sub RefreshGrid()
        ' Every "Refresh" issued in this controller ends here, and the actual grid update is left
        ' to the base class's Refresh command.
        Dim dataSource = Me.ClaimList.DataSource

        'Обновление грида
        MyBase.DoCommand("Refresh")
    End Sub

    Public Overrides ReadOnly Property ToolbarActions() As GALRIRIX.Common.UI.Base.Action()
        Get
            ' A new array is built on every read, and the new-claim menu depends on the debtor
            ' type that the base class exposes.
            Return New GALRIRIX.Common.UI.Base.Action() {ActionCatalog.CreateNewClaimMenu(MyBase.TypeDeptor), ActionCatalog.MassRepaymentAction, ActionCatalog.PrintRegistryAction, ActionCatalog.CloneClaimAction, ActionCatalog.DelClaimAction, CreateOtherMenu()}
        End Get
    End Property

    'Получение перечня действий для контекстного (правого) меню
    Public Overrides ReadOnly Property PopupActions() As GALRIRIX.Common.UI.Base.Action()
        Get
            ' The distribute-money and move-to-queue submenus differ for physical-person
            ' procedures.
            Return New GALRIRIX.Common.UI.Base.Action() {ActionCatalog.ClaimPropsAction, ActionCatalog.CloneClaimAction, ActionCatalog.PrintRegistryAction, ActionCatalog.DelClaimAction, ActionCatalog.CreateDistributeMoneyAction(IsPhysicalProcedure()), ActionCatalog.CreateMoveToQueueMenu(IsPhysicalProcedure())}
        End Get
    End Property

    ''' <summary>
    ''' Opens the existing claim in edit mode (the third argument is False, whereas CloneClaim
    ''' passes True). A null line number is passed as an empty string, and the grid is refreshed
    ''' only when the form returns OK.
    ''' </summary>
    Private Sub ShowClaimProps()
        If ClaimRow IsNot Nothing Then
            Dim numberLine As String = String.Empty
            If Not ClaimRow.Isnumber_lineNull Then
                numberLine = ClaimRow.number_line.ToString
            End If

            Dim oForm As New CreditorClaimForm3(ClaimRow.claim_id, Me.GARTAROState.ManProcId, False, numberLine, False, Nothing)
            If oForm.ShowDialog() = DialogResult.OK Then
                DoCommand("Refresh")
            End If
        End If
    End Sub

    ''' <summary>
    ''' The form is opened for a new claim in the given queue code, and the grid is refreshed only
    ''' on OK.
    ''' </summary>
    Private Sub AddNewClaim(ByVal queue As Byte)
        'Проверка прав доступа
        If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, Me.GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        Dim oForm As New CreditorClaimForm3(Me.GARTAROState.ManProcId, queue, Nothing, "")

        If oForm.ShowDialog() = DialogResult.OK Then
            DoCommand("Refresh")
        End If
    End Sub

    ''' <summary>
    ''' Collects, for all selected rows, the linked transaction ids, the outcome ids recorded in
    ''' claim history, and the distinct team ids. The user is then asked either a plain yes/no
    ''' question or, when linked expenses exist, whether to delete them too. Team flags are reset
    ''' only after the claims are gone, so that ResetTeamActions counts the remaining claims
    ''' correctly.
    ''' </summary>
    Private Sub DeleteClaims()

        'Проверка прав доступа
        If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, Me.GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Delete) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        Dim oneRecord As Boolean = Me.GARTAROState.SelectedRows.Count = 1

        Dim outcomeIds As New List(Of Guid)
        Dim transactionIds As New List(Of Guid)

        Dim teamIds As New List(Of Guid)

        ' Russian word endings follow the selection size. With one row, claimWord is "требование"
        ' and the title uses "текущего требования"; with several rows they become "требования" and
        ' "текущих требований".
        Dim claimWord As String = String.Format("требовани{0}", IIf(oneRecord, "е", "я"))
        Dim dialogTitle As String = String.Format("Удаление текущ{0} требовани{1}", IIf(oneRecord, "его", "их"), IIf(oneRecord, "я", "й"))

        Dim onlyClaimsText As String = String.Format("Удалить только {0}", claimWord)

        Dim withExpensesText As String = String.Format("Удалить {0} и связанные с ним{1} расходы", claimWord, IIf(oneRecord, "", "и"))

        Dim transactionText As New System.Text.StringBuilder
        Dim outcomeText As New System.Text.StringBuilder

        ' History for the whole procedure is loaded once and searched per row, instead of being
        ' queried per claim.
        Dim history As CreditorRegistryDS = CreditorClaimHistoryBO.GetAllByManProcId(Me.GARTAROState.ManProcId)

        For Each row As DataRow In Me.GARTAROState.SelectedRows
            Dim claimId As Guid = CType(row("claim_id"), Guid)
            Dim historyRow As CreditorRegistryDS.CreditorClaimHistoryRow

            If Not row.IsNull("transaction_id") Then
                transactionIds.Add(CType(row("transaction_id"), Guid))
                If transactionText.Length > 0 Then
                    transactionText.Append(", ")
                End If
                ' Math.Abs makes a negative claim_sum appear as a positive amount in the message.
                transactionText.AppendFormat("{0} руб. от {1}", Util.FormatCurrency(Math.Abs(CType(row("claim_sum"), Double))), CType(row("claim_date"), Date).ToShortDateString)
            End If


            If Not row.IsNull("man_proc_team_id") Then
                Dim teamId As Guid = CType(row("man_proc_team_id"), Guid)
                ' A team shared by several selected claims is recorded once.
                If teamIds.IndexOf(teamId) = -1 Then
                    teamIds.Add(teamId)
                End If
            End If


            ' Only the first history row for the claim is considered, and a claim without history
            ' yields Nothing, which adds no outcome.
            historyRow = history.CreditorClaimHistory.FirstOrDefault(Function(item) item.claim_id = claimId)


            If historyRow IsNot Nothing AndAlso Not historyRow.Isoutcome_idNull Then
                outcomeIds.Add(historyRow.outcome_id)
                If outcomeText.Length > 0 Then
                    outcomeText.Append(", ")
                End If
                outcomeText.AppendFormat("{0} руб. от {1}", Util.FormatCurrency(Math.Abs(CType(row("claim_sum"), Double))), CType(row("claim_date"), Date).ToShortDateString)
            End If

        Next

        ' With no linked transactions or outcomes, a simple confirmation is enough, and the claims
        ' are deleted without touching expenses.
        If outcomeIds.Count = 0 AndAlso transactionIds.Count = 0 Then
            Dim question As String = "Вы действительно хотите удалить выделенные требования из реестра?"
            If Alert.YesNo(Me.GARTAROState.MainForm, question) Then
                Me.DeleteSelectedClaims(oneRecord, transactionIds, outcomeIds, False)
                If teamIds.Count > 0 Then
                    Me.ResetTeamActions(teamIds)
                End If
            End If
        Else
            ' When there are no transactions, the text mentions repayments ("погашений") and lists
            ' the outcome amounts. Otherwise it lists only the transaction amounts, even if
            ' outcomes exist too.
            Dim message As String = String.Format("У {0}требовани{1} {2} имеются связанные расходы. Удалить связанные записи?", IIf(transactionIds.Count = 0, "погашений ", ""), IIf(oneRecord, "я", "й"), IIf(transactionIds.Count = 0, outcomeText.ToString, transactionText.ToString))
            Dim oDialog As New FormCustomDialog(dialogTitle, message, onlyClaimsText, withExpensesText, SystemIcons.Information, 600, 0, True, True)
            oDialog.ShowDialog()
            ' Apply (the first button) deletes only the claims, and the second button also deletes
            ' the expenses. Any other result, such as closing the dialog, deletes nothing.
            Select Case oDialog.CustomDialogResult
                Case FormCustomDialog.CustomDialogResults.Apply
                    Me.DeleteSelectedClaims(oneRecord, transactionIds, outcomeIds, False)
                    Me.ResetTeamActions(teamIds)
                Case FormCustomDialog.CustomDialogResults.Second
                    Me.DeleteSelectedClaims(oneRecord, transactionIds, outcomeIds, True)
                    Me.ResetTeamActions(teamIds)
            End Select
        End If


    End Sub

    ''' <summary>
    ''' For each team that has no claims left, clears is_create_cur_claim and sets queue to -1.
    ''' Teams that still have claims are left unchanged. An empty list does nothing, so the
    ''' unguarded calls in the dialog branch are harmless.
    ''' </summary>
    Private Sub ResetTeamActions(ByVal teamIds As List(Of Guid))
        For Each teamId As Guid In teamIds
            If CreditorClaimBO.GetByManProcTeamId(teamId).CreditorClaim.Count = 0 Then
                'Удаление действия
                Dim teamData As ManagerProcedureTeamDS = ManagerProcedureTeamBO.GetById(teamId)
                ' Takes the first row returned for the id, so the team record is expected to
                ' exist.
                Dim teamRow As ManagerProcedureTeamDS.ManagerProcedureTeamRow = teamData.ManagerProcedureTeam(0)
                teamRow.is_create_cur_claim = False
                teamRow.queue = -1
                ManagerProcedureTeamBO.Update(teamData)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Deletion order: outcome expenses (only when deleteExpenses is set, after an info message),
    ''' then the selected claims, then the linked transactions (again only when deleteExpenses is
    ''' set). After that, one log batch is written and the grid refreshed. When deleteExpenses is
    ''' False, the collected id lists are ignored and only the claims are removed.
    ''' </summary>
    Private Sub DeleteSelectedClaims(ByVal oneRecord As Boolean, ByVal transactionIds As List(Of Guid), ByVal outcomeIds As List(Of Guid), ByVal deleteExpenses As Boolean)
        ' One LogsController gathers the entries from both DeleteTransactions calls and the claim
        ' rows, and it is saved once at the end.
        Dim logs As New LogsController

        'Удаление связанных расходов ПУ
        If deleteExpenses AndAlso outcomeIds.Count > 0 Then

            Dim info As String
            If oneRecord Then
                info = "Требование погашено, будет удален расход, созданный при погашении требования"
            Else
                info = "Одно или несколько требований погашены, будут удалены расходы, созданные при погашении требований"
            End If

            Alert.Info(Me.GARTAROState.MainForm, info)
            Me.DeleteTransactions(outcomeIds, logs)

        End If
        'Удаление требования
        CreditorClaimBO.Delete(Me.GARTAROState.SelectedRows, True)

        'Удаление связанных проводок

        If deleteExpenses Then
            Me.DeleteTransactions(transactionIds, logs)
        End If


        If IsLogEnabled() Then

            ' Each selected row is cast to a claim row, so the selection is expected to contain
            ' only creditor claims.
            For Each row As CreditorRegistryDS.CreditorClaimRow In Me.GARTAROState.SelectedRows
                Me.AddDeleteLog(row, logs)
            Next

            logs.SaveLogsToDB(Nothing)
        End If

        DoCommand("Refresh")

    End Sub

    ''' <summary>
    ''' When logging is on, each transaction is fetched and logged before the bulk delete, because
    ''' afterwards its details could no longer be read. Ids that return no row are skipped in the
    ''' log but still passed to Delete.
    ''' </summary>
    Private Sub DeleteTransactions(ByVal transactionIds As List(Of Guid), ByVal logs As LogsController)

        If IsLogEnabled() Then
            For Each transactionId As Guid In transactionIds
                'Do NOT filter by manProcId, because they will be filtered out there
                Dim accounts As AccountDS = AccountTransactionBO.GetById(transactionId, Nothing)

                If accounts.AccountTransaction.Count > 0 Then
                    Me.AddDeleteLog(accounts.AccountTransaction(0), logs)
                End If

            Next
        End If

        AccountTransactionBO.Delete(transactionIds.ToArray, Nothing)
    End Sub

    Private Function IsLogEnabled() As Boolean
        ' Logging needs the ASaveLog setting and a MaxDeptors value of exactly 0; if either fails,
        ' nothing is logged.
        Return Settings.Instance.ASaveLog AndAlso StartupModule.PendingConfig.MaxDeptors = 0
    End Function

    ''' <summary>
    ''' Builds a Russian "deleted record" entry and dispatches on the row's exact runtime type (Is
    ''' GetType, not inheritance). Claim rows log their queue name in the genitive case, along with
    ''' creditor, date, sum, purpose and basis when present. Other rows must have date_created and
    ''' amount, and account_name is optional. A row of any type not listed here builds its text but
    ''' adds no log entry.
    ''' </summary>
    Private Sub AddDeleteLog(ByVal row As DataRow, ByVal logs As LogsController)

        Dim action As String = "Удалена запись "
        Dim details As String
        Dim oType As Type = row.GetType()

        If oType Is GetType(CreditorRegistryDS.CreditorClaimRow) Then
            'для требования кредитора
            action &= "требования " & StringUtils.RegistryQueueName(CByte(row("_queue")), CType(row("_part"), Byte), False, Padezh.Roditelny)

            If Not row.IsNull("claim_date") Then
                details = String.Format("Требование кредитора {0}, дата возникновения: {1}, размер: {2}", row("_name"), row("claim_date").ToShortDateString, row("claim_sum"))
            Else
                details = String.Format("Требование кредитора {0}, размер: {1}", row("_name"), row("claim_sum"))
            End If
            If Not row.IsNull("commitment") Then
                details += ", назначение: " & row("commitment")
            End If
            If Not row.IsNull("claim") Then
                details += ", основание возникновения: " & row("claim")
            End If

            logs.AddLogsToRow(CType(row, CreditorRegistryDS.CreditorClaimRow), action, details, GartaroState.CurrentUser.Id, Me.GARTAROState.ManProcId, True, False)
        Else
            'для проводки, здесь ожидаются все таблицы которые содержат поля date_created, account_name, amount
            details = String.Format("запись от {0}", CType(row("date_created"), Date).ToShortDateString)
            If row.Table.Columns.Contains("account_name") AndAlso Not row.IsNull("account_name") Then
                details = details & String.Format(", счет: {0}", CType(row("account_name"), String))
            End If
            details = details & String.Format(", сумма: {0}", CType(row("amount"), Double))
            If oType Is GetType(AccountDS.AccountTransactionRow) Then
                logs.AddLogsToRow(CType(row, AccountDS.AccountTransactionRow), action, details, GartaroState.CurrentUser.Id, Me.GARTAROState.ManProcId)
            End If
            If oType Is GetType(InternalDS.AccountingSummaryRow) Then
                logs.AddLogsToRow(CType(row, InternalDS.AccountingSummaryRow), action, details, GartaroState.CurrentUser.Id, Me.GARTAROState.ManProcId)
            End If
            If oType Is GetType(InternalDS.AccountingAllRow) Then
                logs.AddLogsToRow(CType(row, InternalDS.AccountingAllRow), action, details, GartaroState.CurrentUser.Id, Me.GARTAROState.ManProcId)
            End If
            If oType Is GetType(InternalDS.AccountingOutcomeRow) Then
                logs.AddLogsToRow(CType(row, InternalDS.AccountingOutcomeRow), action, details, GartaroState.CurrentUser.Id, Me.GARTAROState.ManProcId)
            End If
            If oType Is GetType(InternalDS.AccountingIncomeRow) Then
                logs.AddLogsToRow(CType(row, InternalDS.AccountingIncomeRow), action, details, GartaroState.CurrentUser.Id, Me.GARTAROState.ManProcId)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the current claim in clone mode. On OK, the grid is refreshed first so that the new
    ''' row exists, and then the selection is replaced with the clone, found by its claim_id in the
    ''' grid's index column. If the clone is not found, the selection is left empty.
    ''' </summary>
    Private Sub CloneClaim()
        'Проверка прав доступа
        If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, Me.GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        If ClaimRow IsNot Nothing Then
            Dim oForm As New CreditorClaimForm3(ClaimRow.claim_id, Me.GARTAROState.ManProcId, True, "", False, Nothing)
            If oForm.ShowDialog() = DialogResult.OK Then
                DoCommand("Refresh")
                Me.GARTAROState.GridContentView.ContentViewGrid.Grid.SelectedRows.Clear()
                Dim newRow As Xceed.Grid.Row = GridRowHelper.FindRowById(Me.GARTAROState.GridContentView.ContentViewGrid.Grid, oForm.ClaimRow.claim_id, Me.GARTAROState.GridContentView.ContentViewState.IndexColumnName)
                If newRow IsNot Nothing Then
                    Me.GARTAROState.GridContentView.ContentViewGrid.Grid.SelectedRows.Add(newRow)
                    Me.GARTAROState.GridContentView.ContentViewGrid.Grid.CurrentRow = newRow
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Maps the code to the Russian phrase for the confirmation. Codes 11 to 14 have their own
    ''' text, and any other value, including 15, reads as the fifth queue. After a yes, the current
    ''' claim is copied into a fresh dataset together with its registry row, and both are handed to
    ''' the business layer for the move.
    ''' </summary>
    Private Sub MoveClaimToQueue(ByVal queue As Byte)
        'Проверка прав доступа
        If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, Me.GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Exit Sub
        End If

        Dim queueText As String

        Select Case queue
            Case 11 : queueText = "в первую"
            Case 12 : queueText = "во вторую"
            Case 13 : queueText = "в третью"
            Case 14 : queueText = "в четвёртую"
            Case Else : queueText = "в пятую"
        End Select

        Dim question As String = "Вы действительно хотите перенести выделенное требование " & queueText & " очередь?"

        If Alert.YesNo(Me.GARTAROState.MainForm, question) Then

            Dim oRegistry As New CreditorRegistryDS
            ' ImportRow copies the claim row into the new dataset, so the grid's own row is not
            ' attached to it.
            CType(oRegistry.CreditorClaim, DataTable).ImportRow(ClaimRow)
            CreditorRegistryBO.GetById(ClaimRow.registry_id, oRegistry, Nothing)
            CreditorClaimBO.MoveCurrentClaimToOtherQueue(oRegistry, queue, Me.GARTAROState.ManProcId)
            DoCommand("Refresh")
        End If

    End Sub

End Class
End Namespace
