' Runs the money-movement section of a procedure. It builds the toolbar, sends named commands to
' dialogs for income, expense, transfer and account-group records, and reloads and reselects the
' grid afterwards. DoCommand is the one entry point: each command must pass EnabledCommand, runs
' under a wait cursor, and any name not handled here goes to the host. Handlers read the selected
' row and the procedure ids from the shared GARTAROState and show a modal dialog. On OK they call
' DoCommand("Refresh") before finding the saved row by its transaction id, so the search runs on
' current data. Filter settings are saved per user as JSON in the user record and copied into the
' current list or summary state.
Imports GARTARO.Common.CS
Imports GARTARO.Data.CS.Account.Model
Imports GARTARO.Domain
Imports GARTARO.Filters
Imports GARTARO.UserPermission
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.DBCommon
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
Public Class AccountingAllController
    Inherits AccountingSectionHost

    ''' <summary>
    ''' Shared across instances, so the menu view of the most recently built controller owns the
    ''' filter dialog for all of them.
    ''' </summary>
    Private Shared s_menuView As IView
    Private Shared Logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(AccountingAllController))
#Region "Singleton"
    ''' <summary>
    ''' Each constructor call overwrites this field, so it holds the latest controller;
    ''' CreateInstance and the property setter replace it too.
    ''' </summary>
    Private Shared s_instance As AccountingAllController = Nothing

    ''' <summary>
    ''' Passes the view to the base host and records both the view and this instance in the shared
    ''' fields. The section name set here is the label sent with every analytics action below.
    ''' </summary>
    Public Sub New(menuView As IView)
        MyBase.New(menuView)
        s_menuView = menuView
        s_instance = Me
        Me.SectionName = "Движение средств"
    End Sub

    ''' <summary>
    ''' Plain access to the shared field. Nothing is created on first read, so the value stays
    ''' Nothing until a constructor or CreateInstance has run.
    ''' </summary>
    Public Shared Property AccountingAllControllerInstance() As AccountingAllController
        Get
            Return s_instance
        End Get
        Set(value As AccountingAllController)
            s_instance = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Only the report-parameters action is offered for printing; DoPrint handles that command by
    ''' opening the filter dialog first.
    ''' </summary>
    Public Overrides ReadOnly Property PrintActions As GALRIRIX.Common.UI.Base.Action()
        Get
            Return New GALRIRIX.Common.UI.Base.Action() {SectionController.PrintActionSet.ReportParams}
        End Get
    End Property

    ''' <summary>
    ''' The constructor already stores the new controller in s_instance, so this assignment repeats
    ''' what the constructor did.
    ''' </summary>
    Public Shared Sub CreateInstance(menuView As IView)
        s_instance = New AccountingAllController(menuView)
    End Sub

    ''' <summary>
    ''' Rebuilt on every read, with one or two database lookups for the current procedure.
    ''' Non-custom type 10 and type 9 start with MainMenu; every other type, including a custom type
    ''' 10, starts with AccountingCommands.Reglament.
    ''' </summary>
    Public Overrides ReadOnly Property ToolbarActions() As GALRIRIX.Common.UI.Base.Action()
        Get
            Dim actionList As New List(Of GALRIRIX.Common.UI.Base.Action)
            Dim procedureType As String = DBCommon.GetProcedureType(GARTAROState.ProcedureID)
            Dim IsProcedureCustomed As Boolean = False

            If procedureType = 10 Then
                ' Custom status is only looked up for type 10; for every other type it stays False
                ' and has no effect.
                IsProcedureCustomed = DBCommon.IsProcedureCustom(GARTAROState.ProcedureID)
            End If

            If procedureType = 10 And Not IsProcedureCustomed Then
                actionList.Add(AccountingCommands.MainMenu)
            Else
                If procedureType = 9 Then
                    actionList.Add(AccountingCommands.MainMenu)
                Else
                    actionList.Add(AccountingCommands.Reglament)
                End If
            End If

            ' The two lists differ only in their ninth entry. Non-custom type 10 gets Undo, and
            ' every other case gets Complex. For example, type 9 shows MainMenu together with
            ' Complex, and a custom type 10 shows Reglament with Complex.
            If procedureType = 10 And Not IsProcedureCustomed Then
                actionList.AddRange({
                    AccountingCommands.Filter,
                    AccountingCommands.PrintList,
                    AccountingCommands.ReportParams,
                    AccountingCommands.Search,
                    AccountingCommands.ResetSearch,
                    AccountingCommands.Batch,
                    AccountingCommands.ZoomIn,
                    AccountingCommands.Order,
                    AccountingCommands.Undo,
                   AccountingCommands.AccBalance})
            Else
                actionList.AddRange({
                  AccountingCommands.Filter,
                  AccountingCommands.PrintList,
                  AccountingCommands.ReportParams,
                  AccountingCommands.Search,
                  AccountingCommands.ResetSearch,
                  AccountingCommands.Batch,
                  AccountingCommands.ZoomIn,
                  AccountingCommands.Order,
                  AccountingCommands.Complex,
                  AccountingCommands.AccBalance})
            End If
            Return actionList.ToArray()
        End Get
    End Property

    ''' <summary>
    ''' Rows have no grid actions of their own; row commands reach the controller through the
    ''' toolbar and DoCommand.
    ''' </summary>
    Public Overrides ReadOnly Property GridActions As GALRIRIX.Common.UI.Base.Action()
        Get
            Return New GALRIRIX.Common.UI.Base.Action() {}
        End Get
    End Property

    ''' <summary>
    ''' True only when a row is selected and its transaction_type is income, expense or transfer.
    ''' Account-property rows and an empty selection give False. DoAddTransactionDialog checks this
    ''' before opening the clone dialog.
    ''' </summary>
    Private ReadOnly Property IsCloned As Boolean
        Get
            If GARTAROState.CurrentRow Is Nothing Then
                Return False
            End If
            Return CInt(GARTAROState.CurrentRow("transaction_type")) = DBCommon.AccountingTypeEnum.IncomeAccount OrElse CInt(GARTAROState.CurrentRow("transaction_type")) = DBCommon.AccountingTypeEnum.ExpensesAccount OrElse CInt(GARTAROState.CurrentRow("transaction_type")) = DBCommon.AccountingTypeEnum.TransferAccount
        End Get
    End Property

#Region "Filter"

    ''' <summary>The filter of the records ("Итоги" and the lists of all, incomes, outcomes); True when it was changed.</summary>
    Private Function B_OpenFormAccountSummaryFiltersDialog() As Boolean
        ' In the enterprise edition the user needs update rights in the project group. Without
        ' them a warning is shown, and False tells DoPrint to stop.
        If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Update) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Return False
        End If
        ' The summary ("Итоги") and the lists keep the same user's settings, each in its own state.
        Dim controllerState As AccountSummaryView = TryCast(GARTAROState.GridContentView.ContentViewState, AccountSummaryView)
        ' The grid state is either a summary state or a list state; the cast that does not match
        ' yields Nothing, and the state that is set supplies the settings object.
        Dim listState As AccountingListState = TryCast(GARTAROState.GridContentView.ContentViewState, AccountingListState)
        Dim settings As AccountSummarySettings = If(controllerState IsNot Nothing, controllerState.AccountsFilterSettings, listState.AccountsFilterSettings)
        ' With the all-time option the begin date is cleared and the end date is set to the last
        ' operation date. The form therefore opens on the whole span instead of a stale range.
        If settings.ShowForAllTime Then
            settings.DateBegin = Nothing
            settings.DateEnd = If(controllerState IsNot Nothing, controllerState.LastOperationDate, listState.LastOperationDate)
        End If
        Dim formSettings As New AccountSummaryFilterForm(settings)
        ' Cancel leaves both the stored settings and the current settings unchanged and returns
        ' False.
        If formSettings.ShowDialog(s_menuView) = DialogResult.OK Then
            settings = formSettings.FilterSettings
            ' The chosen settings are written as JSON to the current user's record, so they are
            ' restored later for both the summary and the lists.
            Dim ds As UserDS = UserBO.GetById(Global.CreditorClaims.GartaroState.CurrentUser.Id)
            ds.User(0).account_summary_settings = JsonConvert.SerializeObject(settings)
            UserBO.Update(ds)
            ' The state must hold the new settings before Refresh so that the reload uses them.
            ' After the reload the comment column is refitted and the first row is selected.
            If controllerState IsNot Nothing Then controllerState.AccountsFilterSettings = settings Else listState.AccountsFilterSettings = settings
            DoCommand("Refresh")
            DoCommand("ResizeCtrl")
            B_HighlightFirstGridRow()
            Return True
        End If
        Return False
    End Function

#End Region

#Region "Present Income Debtor"

    Private Sub B_AccountTransactionProps()
        ' Both values come from the selected row: transaction_type picks the dialog and
        ' transaction_id names the record it edits. Types outside the four cases do nothing.
        Dim transactionType As DBCommon.AccountingTypeEnum = CType(GARTAROState.CurrentRow("transaction_type"), DBCommon.AccountingTypeEnum)
        Dim changedId As Guid = GARTAROState.CurrentRow("transaction_id")
        Select Case transactionType
            Case DBCommon.AccountingTypeEnum.IncomeAccount
                ShowIncomeDlg(changedId)
            Case DBCommon.AccountingTypeEnum.ExpensesAccount
                ShowExpensesDlg(changedId)
            Case DBCommon.AccountingTypeEnum.TransferAccount
                ShowTransferDlg(changedId)
            Case DBCommon.AccountingTypeEnum.AccountProperty
                ' Account-property rows open the account dialog, and the grid is refreshed
                ' whatever that dialog returns.
                Dim accountId As Guid = GARTAROState.CurrentRow("account_id")
                Dim frm As New AccountDialog(accountId, GARTAROState.ManProcId)
                frm.ShowDialog()
                DoCommand("Refresh")
        End Select
    End Sub

    Private Sub ShowIncomeDlg(changedId As Guid)
        ' An empty id means a new income. The two analytics actions only tell creating apart from
        ' editing.
        If changedId = Guid.Empty Then
            GoogleAnalytics.Instance().SendAction("Регистрация нового дохода", Me.SectionName, "Новый доход")
        Else
            GoogleAnalytics.Instance().SendAction("Свойства дохода", Me.SectionName, "Свойства дохода")
        End If
        Dim dlg As New TransactionEditForm(GARTAROState.ManProcId, changedId, AccountingAccount, DBCommon.AccountingTypeEnum.IncomeAccount, False, False, True, False, Nothing, Guid.Empty, True, Nothing, Nothing, Nothing, Guid.Empty)
        ' On OK the grid is reloaded first so the saved record is present, and only then is its
        ' row selected.
        If dlg.ShowDialog(GARTAROState.MainForm) = DialogResult.OK Then
            DoCommand("Refresh")
            HighlightTransactionRow(dlg)
        End If
    End Sub

    Private Sub HighlightTransactionRow(dlg As TransactionEditForm)
        ' The old selection is cleared first so only the saved transaction ends up selected. The
        ' row is found by dlg.TransactionId in the grid state's index column.
        GARTAROState.GridContentView.ContentViewGrid.Grid.SelectedRows.Clear()
        Dim row As Xceed.Grid.Row = GridRowHelper.FindRowById(GARTAROState.GridContentView.ContentViewGrid.Grid, dlg.TransactionId, GARTAROState.GridContentView.ContentViewState.IndexColumnName)
        HighlightRow(row)
    End Sub

    Private Sub HighlightRow(row As Xceed.Grid.Row)
        ' A row that was not found, or that is hidden by the current filter, is left alone, so the
        ' selection stays empty.
        If row IsNot Nothing AndAlso row.Visible Then
            row.Visible = True
            GARTAROState.GridContentView.ContentViewGrid.Grid.SelectedRows.Add(row)
            GARTAROState.GridContentView.ContentViewGrid.Grid.CurrentRow = row
            GARTAROState.GridContentView.ContentViewGrid.Grid.CurrentRow.BringIntoView()
        End If
    End Sub

#End Region

#Region "Present Expenses Debtor"

    Private Sub ShowExpensesDlg(changedId As Guid)
        If changedId = Guid.Empty Then
            GoogleAnalytics.Instance().SendAction("Регистрация нового расхода", Me.SectionName, "Новый расход")
        Else
            GoogleAnalytics.Instance().SendAction("Свойства расхода", Me.SectionName, "Свойства расхода")
        End If
        ' Retry only starts the loop. The dialog reopens with a fresh dataset as long as it closes
        ' with a result other than Cancel, OK or None.
        Dim result As DialogResult = DialogResult.Retry
        While result <> DialogResult.Cancel AndAlso result <> DialogResult.OK AndAlso result <> DialogResult.None
            ' The dialog fills this dataset when the expense produces a creditor claim. A new
            ' dataset on each pass keeps a reopened dialog from seeing a claim from an earlier
            ' attempt.
            Dim principal As New CreditorRegistryDS()
            Dim dlg As New TransactionEditForm(GARTAROState.ManProcId, changedId, AccountingAccount, DBCommon.AccountingTypeEnum.ExpensesAccount, False, False, True, False, principal, Guid.Empty, True, Nothing, Nothing, Nothing, Guid.Empty)
            result = dlg.ShowDialog(GARTAROState.MainForm)
            If result = DialogResult.OK Then
                ' If a claim was produced and the dialog's checkbox is not ticked, the form of the
                ' first claim opens before the grid refresh.
                If principal.CreditorClaim.Count > 0 AndAlso Not dlg.cbOpenFormDialogCreateClaimCur.Checked Then
                    Dim propsDialog As New CreditorClaimForm3(principal.CreditorClaim(0), GARTAROState.ManProcId, False)
                    propsDialog.ShowDialog()
                End If
                DoCommand("Refresh")
                HighlightTransactionRow(dlg)
            End If
        End While
    End Sub

    ''' <summary>
    ''' Creates an expense with the given variant flags, using the same retry loop as
    ''' ShowExpensesDlg. It selects the new row without checking that it is visible, and it reads
    ''' the claim choice from the dialog's checkbox rather than from the user record.
    ''' </summary>
    Protected Sub AddTransaction(Optional isPost As Boolean = False, Optional isEfrsb As Boolean = False, Optional isKommersant As Boolean = False)
        Dim result As DialogResult = DialogResult.Retry

        While result <> DialogResult.Cancel AndAlso result <> DialogResult.OK AndAlso result <> DialogResult.None
            Dim principal As New CreditorRegistryDS()
            Dim dlg As New TransactionEditForm(GARTAROState.ManProcId, AccountingAccount, DBCommon.AccountingTypeEnum.ExpensesAccount, isPost, True, isEfrsb, isKommersant, False, principal, Guid.Empty, False, False)
            result = dlg.ShowDialog(GARTAROState.MainForm)
            If result = DialogResult.OK Then
                DoCommand("Refresh")
                GARTAROState.GridContentView.ContentViewGrid.Grid.SelectedRows.Clear()
                Dim row As Xceed.Grid.Row = GridRowHelper.FindRowById(GARTAROState.GridContentView.ContentViewGrid.Grid, dlg.TransactionId, GARTAROState.GridContentView.ContentViewState.IndexColumnName)
                If row IsNot Nothing Then
                    GARTAROState.GridContentView.ContentViewGrid.Grid.SelectedRows.Add(row)
                    GARTAROState.GridContentView.ContentViewGrid.Grid.CurrentRow = row
                End If
                If principal.CreditorClaim.Count > 0 AndAlso Not dlg.cbOpenFormDialogCreateClaimCur.Checked Then
                    Dim propsDialog As New CreditorClaimForm3(principal.CreditorClaim(0), GARTAROState.ManProcId, False)
                    propsDialog.ShowDialog()
                End If
            End If
        End While
    End Sub

#End Region

#Region "Present Transfer Debtor"

    ''' <summary>
    ''' Same create-or-edit split as for income: an empty id is reported to analytics as a new
    ''' transfer.
    ''' </summary>
    Private Sub ShowTransferDlg(changedId As Guid)
        If changedId = Guid.Empty Then
            GoogleAnalytics.Instance().SendAction("Регистрация нового переноса ДС", Me.SectionName, "Новый перенос ДС")
        Else
            GoogleAnalytics.Instance().SendAction("Свойства переноса ДС", Me.SectionName, "Свойства переноса ДС")
        End If
        Dim dlg As New TransactionEditForm(GARTAROState.ManProcId, changedId, AccountingAccount, DBCommon.AccountingTypeEnum.TransferAccount, False, False, True, False, Nothing, Guid.Empty, True, Nothing, Nothing, Nothing, Guid.Empty)
        If dlg.ShowDialog(GARTAROState.MainForm) = DialogResult.OK Then
            DoCommand("Refresh")
            HighlightTransactionRow(dlg)
        End If
    End Sub

#End Region

#Region "Present Debtor"

    ''' <summary>
    ''' Enterprise users need create rights in the project group; without them only a warning is
    ''' shown. The same check guards each Create method below, cloning and the Excel export.
    ''' </summary>
    Protected Sub CreateIncome()

        If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If
        ShowIncomeDlg(Guid.Empty)
    End Sub

    Protected Sub CreateOutcome()
        If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If
        ShowExpensesDlg(Guid.Empty)
    End Sub

    Protected Sub CreateTransfer()
        If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If
        ShowTransferDlg(Guid.Empty)
    End Sub

    Protected Sub CreateEfrsbOutcome()
        If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If
        ' An expense needs an account. When the procedure has none, the account dialog opens for a
        ' new one, and the command ends unless that dialog returns OK.
        Dim ds As AccountDS = AccountBO.GetAll(GARTAROState.ManProcId)
        If ds.Account.Count = 0 Then
            Dim frm As New AccountDialog(Guid.Empty, GARTAROState.ManProcId)
            If frm.ShowDialog(GARTAROState.MainForm) <> DialogResult.OK Then Return
        End If
        ' AccountingAccount only chooses the analytics label here; the flags passed next choose
        ' the expense variant.
        If AccountingAccount = Guid.Empty Then
            GoogleAnalytics.Instance().SendAction("Регистрация нового расхода", Me.SectionName, "Расход ЕФРСБ")
        Else
            GoogleAnalytics.Instance().SendAction("Свойства расхода", Me.SectionName, "Расход ЕФРСБ")
        End If
        AddTransactionWithOptions(False, True, False, False)
    End Sub

    ''' <summary>
    ''' The flags go to TransactionEditForm by position, in the order post, EFRSB, newspaper, living
    ''' wage. Each Create…Outcome caller sets exactly one of them.
    ''' </summary>
    Protected Sub AddTransactionWithOptions(Optional isPost As Boolean = False, Optional isEfrsb As Boolean = False, Optional isKommersant As Boolean = False, Optional isLivingWage As Boolean = False)
        Dim result As DialogResult = DialogResult.Retry

        While result <> DialogResult.Cancel AndAlso result <> DialogResult.OK AndAlso result <> DialogResult.None
            Dim principal As New CreditorRegistryDS()
            Dim dlg As New TransactionEditForm(GARTAROState.ManProcId, AccountingAccount, DBCommon.AccountingTypeEnum.ExpensesAccount, isPost, True, isEfrsb, isKommersant, isLivingWage, principal, Guid.Empty, False, False)
            result = dlg.ShowDialog(GARTAROState.MainForm)
            If result = DialogResult.OK Then
                DoCommand("Refresh")
                GARTAROState.GridContentView.ContentViewGrid.Grid.SelectedRows.Clear()
                Dim row As Xceed.Grid.Row = GridRowHelper.FindRowById(GARTAROState.GridContentView.ContentViewGrid.Grid, dlg.TransactionId, GARTAROState.GridContentView.ContentViewState.IndexColumnName)
                HighlightRow(row)
                ' Whether to skip the claim form is read fresh on each pass from the current
                ' user's stored open_create_form_claim_cur flag, not from the dialog's checkbox.
                If principal.CreditorClaim.Count > 0 AndAlso Not UserBO.GetById(Global.CreditorClaims.GartaroState.CurrentUser.Id).User(0).open_create_form_claim_cur Then
                    Dim propsDialog As New CreditorClaimForm3(principal.CreditorClaim(0), GARTAROState.ManProcId, False)
                    propsDialog.ShowDialog()
                End If
            End If
        End While
    End Sub

    ''' <summary>
    ''' Newspaper variant: the same account check and analytics split as the EFRSB expense, then
    ''' isKommersant is set.
    ''' </summary>
    Protected Sub CreateNewspaperOutcome()
        If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If
        Dim ds As AccountDS = AccountBO.GetAll(GARTAROState.ManProcId)
        If ds.Account.Count = 0 Then
            Dim frm As New AccountDialog(Guid.Empty, GARTAROState.ManProcId)
            If frm.ShowDialog(GARTAROState.MainForm) <> DialogResult.OK Then Return
        End If
        If AccountingAccount = Guid.Empty Then
            GoogleAnalytics.Instance().SendAction("Регистрация нового расхода", Me.SectionName, "Расход Коммерсант")
        Else
            GoogleAnalytics.Instance().SendAction("Свойства расхода", Me.SectionName, "Расход Коммерсант")
        End If
        AddTransactionWithOptions(False, False, True, False)
    End Sub

    ''' <summary>
    ''' Postal variant: the same account check, then isPost is set.
    ''' </summary>
    Protected Sub CreatePostOutcome()
        If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If
        Dim ds As AccountDS = AccountBO.GetAll(GARTAROState.ManProcId)
        If ds.Account.Count = 0 Then
            Dim frm As New AccountDialog(Guid.Empty, GARTAROState.ManProcId)
            If frm.ShowDialog(GARTAROState.MainForm) <> DialogResult.OK Then Return
        End If

        If AccountingAccount = Guid.Empty Then
            GoogleAnalytics.Instance().SendAction("Регистрация нового расхода", Me.SectionName, "Расход Почта")
        Else
            GoogleAnalytics.Instance().SendAction("Свойства расхода", Me.SectionName, "Расход Почта")
        End If
        AddTransactionWithOptions(True, False, False, False)
    End Sub

    ''' <summary>
    ''' Living-wage variant: it sets isLivingWage, which only AddTransactionWithOptions passes on to
    ''' the dialog.
    ''' </summary>
    Protected Sub CreateLivingWageOutcome()
        If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If

        Dim ds As AccountDS = AccountBO.GetAll(GARTAROState.ManProcId)
        If ds.Account.Count = 0 Then
            Dim frm As New AccountDialog(Guid.Empty, GARTAROState.ManProcId)
            If frm.ShowDialog(GARTAROState.MainForm) <> DialogResult.OK Then Return
        End If

        If AccountingAccount = Guid.Empty Then
            GoogleAnalytics.Instance().SendAction("Регистрация нового расхода", Me.SectionName, "Расход на выплату прожиточного минимума")
        Else
            GoogleAnalytics.Instance().SendAction("Свойства расхода", Me.SectionName, "Расход на выплату прожиточного минимума")
        End If
        AddTransactionWithOptions(False, False, False, True)
    End Sub

#End Region

    ''' <summary>
    ''' Clones the selected record. Its id goes to the dialog with Nothing as the type, which VB
    ''' turns into the enum's zero value.
    ''' </summary>
    Private Sub CloneRecord()
        If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
            Alert.Warning(Nothing, PermissionChecker.NotEnoughEmplAccessLevel())
            Return
        End If
        Dim changedId As Guid = GARTAROState.CurrentRow("transaction_id")
        DoAddTransactionDialog(changedId, Nothing)
    End Sub

    Private Sub DoAddTransactionDialog(changedId As Guid, onType As DBCommon.AccountingTypeEnum)
        ' Nothing happens unless a record id is given and the selected row is an income, expense
        ' or transfer.
        If changedId <> Guid.Empty AndAlso Me.IsCloned Then
            ' Any error while reading the type or sending analytics is ignored, so the clone
            ' dialog still opens.
            Try
                Select Case CType(GARTAROState.CurrentRow("transaction_type"), DBCommon.AccountingTypeEnum)
                    Case DBCommon.AccountingTypeEnum.ExpensesAccount
                        GoogleAnalytics.Instance().SendAction("Клонирование расхода", Me.SectionName, "Клонирование расхода")
                    Case DBCommon.AccountingTypeEnum.TransferAccount
                        GoogleAnalytics.Instance().SendAction("Клонирование переноса ДС", Me.SectionName, "Клонирование переноса ДС")
                    Case DBCommon.AccountingTypeEnum.IncomeAccount
                        GoogleAnalytics.Instance().SendAction("Клонирование дохода", Me.SectionName, "Клонирование дохода")
                End Select
            Catch ex As Exception

            End Try
            Dim principal As New CreditorRegistryDS()
            Dim dlg As New TransactionEditForm(GARTAROState.ManProcId, changedId, AccountingAccount, onType, True, False, False, False, principal, Guid.Empty, True, Nothing, Nothing, Nothing, Guid.Empty)
            ' On OK the grid reloads, the saved copy's row is selected if it is found, and the
            ' claim form may follow, as in AddTransactionWithOptions.
            If dlg.ShowDialog(GARTAROState.MainForm) = DialogResult.OK Then
                DoCommand("Refresh")

                GARTAROState.GridContentView.ContentViewGrid.Grid.SelectedRows.Clear()
                Dim row As Xceed.Grid.Row = GridRowHelper.FindRowById(GARTAROState.GridContentView.ContentViewGrid.Grid, dlg.TransactionId, GARTAROState.GridContentView.ContentViewState.IndexColumnName)
                If row IsNot Nothing Then
                    GARTAROState.GridContentView.ContentViewGrid.Grid.SelectedRows.Add(row)
                    GARTAROState.GridContentView.ContentViewGrid.Grid.CurrentRow = row
                End If
                If principal.CreditorClaim.Count > 0 AndAlso Not UserBO.GetById(Global.CreditorClaims.GartaroState.CurrentUser.Id).User(0).open_create_form_claim_cur Then
                    Dim propsDialog As New CreditorClaimForm3(principal.CreditorClaim(0), GARTAROState.ManProcId, False)
                    propsDialog.ShowDialog()
                End If
            End If
        End If
    End Sub

#Region "Present Accounts"

    ''' <summary>
    ''' Opens the dialog of the first account whose group matches the requested type. For example,
    ''' ManagerAccount maps to AccountingGroupsEnum.ManagerAccount. If the procedure has accounts
    ''' but none in that group, the warning names the group "Собственные средства АУ".
    ''' </summary>
    Private Sub OpenAccountProps(onType As AccountType)
        Dim ds As AccountDS = AccountBO.GetAll(GARTAROState.ManProcId)
        If ds.Account.Count > 0 Then
            ' -1 marks a type with no mapped group; that case gets its own warning instead of a
            ' search.
            Dim paccGroup As AccountingGroupsEnum = -1
            Select Case onType
                Case AccountType.CashAccount
                    paccGroup = AccountingGroupsEnum.CashAccount
                Case AccountType.DebtorAccount
                    paccGroup = AccountingGroupsEnum.DeptorAccount
                Case AccountType.ManagerAccount
                    paccGroup = AccountingGroupsEnum.ManagerAccount
                Case AccountType.DepositAccount
                    paccGroup = AccountingGroupsEnum.DepositAccount
                Case AccountType.PledgeAccount
                    paccGroup = AccountingGroupsEnum.PledgeAccount
            End Select
            If paccGroup <> -1 Then
                Dim row As AccountDS.AccountRow = FindAccounts(ds, paccGroup)
                If row IsNot Nothing Then
                    Dim frm As New AccountDialog(row.account_id, GARTAROState.ManProcId)
                    frm.ShowDialog()
                    DoCommand("Refresh")
                Else
                    Dim accGroupName As String = GetAccountName(paccGroup)
                    Alert.Warning(GARTAROState.MainForm, $"Учётная группа ""{accGroupName}"" отсутствует в выбранной процедуре, для начала необходимо её создать")
                End If
            Else
                Alert.Warning(GARTAROState.MainForm, "Выбранный тип учётной группы отсутствует в перечне")
            End If
        Else
            Alert.Warning(GARTAROState.MainForm, "Отсутствуют учётные группы по процедуре, для начала их необходимо создать")
        End If
    End Sub

    Private Function FindAccounts(accounts As AccountDS, onType As AccountingGroupsEnum) As AccountDS.AccountRow
        Dim searchingType As Integer = onType
        ' Groups are compared as Integer, and rows with a null group are skipped. The first match
        ' wins, so when several accounts share a group only the earliest one in the dataset is
        ' opened.
        For Each item As AccountDS.AccountRow In accounts.Account
            If Not item.Isaccount_groupNull() AndAlso item.account_group = searchingType Then
                Return item
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Display names used in warnings; any group outside the five gets an empty string.
    ''' </summary>
    Private Function GetAccountName(accountGroup As AccountingGroupsEnum) As String
        Select Case accountGroup
            Case AccountingGroupsEnum.CashAccount
                Return "Касса"
            Case AccountingGroupsEnum.DeptorAccount
                Return "Основной"
            Case AccountingGroupsEnum.DepositAccount
                Return "Задатки"
            Case AccountingGroupsEnum.PledgeAccount
                Return "Залоговый"
            Case AccountingGroupsEnum.ManagerAccount
                Return "Собственные средства АУ"
            Case Else
                Return String.Empty
        End Select
    End Function

    Private Sub PresentManagerAccount()
        OpenAccountProps(AccountType.ManagerAccount)
    End Sub

    Private Sub BPresentAccountDebt()
        OpenAccountProps(AccountType.DebtorAccount)
    End Sub

    Private Sub PresentPledgeAccount()
        ' Only the first pledge account is edited; without one the group is to be made first (the
        ' list of the groups).
        Dim pledgeAccount As AccountDS = AccountBO.GetByGroupAndManprocId(GARTAROState.ManProcId, AccountingGroupsEnum.PledgeAccount)
        If pledgeAccount.Account.Count = 0 Then
            Alert.Warning(GARTAROState.MainForm, $"Учётная группа ""{GetAccountName(AccountingGroupsEnum.PledgeAccount)}"" отсутствует в выбранной процедуре, для начала необходимо её создать")
            Return
        End If
        ' Pledge settings span two datasets: the account row and the debtor's account data. Both
        ' are loaded here and both are written back on OK.
        Dim credDeptAcc As DeptorAccountDS = DeptorAccountBO.GetByDeptorId(Me.GARTAROState.DebtorID)
        Dim formPledgeAccountProps As New AccountGroupPropsForm(LicenseService.License.license_id, Global.CreditorClaims.GartaroState.MaxSupportDate, credDeptAcc, Me.GARTAROState.DebtorID)
        Dim pledgeAccountRow As AccountDS.AccountRow = pledgeAccount.Account(0)
        formPledgeAccountProps.Text = $"{formPledgeAccountProps.Text} Залоговый"
        ' The helper copies from both sources into the form's info object; FillAccountGroupInfo
        ' copies the edited info back the other way after OK.
        formPledgeAccountProps.AccountGroupInfo = AccountGroupInfoHelper.GetAccountGroupInfo(pledgeAccountRow, credDeptAcc)
        If formPledgeAccountProps.ShowDialog() = DialogResult.OK Then
            AccountGroupInfoHelper.FillAccountGroupInfo(formPledgeAccountProps.AccountGroupInfo, pledgeAccountRow, credDeptAcc)
            ' Both datasets are saved before the refresh so the grid reads the new values; Cancel
            ' saves nothing.
            AccountBO.Update(pledgeAccount)
            DeptorAccountBO.UpdateAll(credDeptAcc)
            DoCommand("Refresh")
        End If
    End Sub

    Private Sub PresentCashAccount()
        OpenAccountProps(AccountType.CashAccount)
    End Sub

    Private Sub PresentDepositAccount()
        OpenAccountProps(AccountType.DepositAccount)
    End Sub

#End Region

    ''' <summary>
    ''' Gives the information_note column whatever width the other visible columns leave. Example: a
    ''' 1000-wide grid with paddings of 5 and 5 and other columns totalling 700 gives 1000 + 10 - 30
    ''' - 700 = 280. If the other columns total 1000, the result -20 is clamped to 0 and then,
    ''' because it is at most 20, replaced by 400.
    ''' </summary>
    Private Sub ResizeCommentColumn()
        Dim gridWidth As Integer = 0
        Dim columnNote As Xceed.Grid.Column = Nothing
        Dim gridCtrlWidth As Integer = GARTAROState.GridContentView.ContentViewGrid.Grid.Width

        Dim gridCtrlLeftPadding As Integer = GARTAROState.GridContentView.ContentViewGrid.Grid.Padding.Left
        Dim gridCtrlRightPadding As Integer = GARTAROState.GridContentView.ContentViewGrid.Grid.Padding.Right

        For Each column As Xceed.Grid.Column In GARTAROState.GridContentView.ContentViewGrid.Grid.Columns
            If column.FieldName = "information_note" Then
                columnNote = column
            Else
                If column.Visible Then
                    gridWidth += column.Width
                End If
            End If
        Next

        ' A grid without a note column is left unchanged.
        If columnNote Is Nothing Then Return

        Dim noteColumnWidth As Integer = gridCtrlWidth + gridCtrlLeftPadding + gridCtrlRightPadding - 30 - gridWidth
        columnNote.Width = CInt(IIf(noteColumnWidth >= 0, noteColumnWidth, 0))

        If noteColumnWidth <= 20 Then
            columnNote.Width = 400
        End If
    End Sub

    ''' <summary>
    ''' Selects the first row in sorted order that is both visible and selectable, and scrolls it
    ''' into view. If no row qualifies, the selection is just left empty.
    ''' </summary>
    Private Sub B_HighlightFirstGridRow()
        Dim grid As Xceed.Grid.GridControl = GARTAROState.GridContentView.ContentViewGrid.Grid
        GARTAROState.GridContentView.ContentViewGrid.Grid.SelectedRows.Clear()
        If grid.DataRows.Count > 0 Then
            Dim row As Xceed.Grid.DataRow = Nothing
            For Each r As Xceed.Grid.DataRow In grid.GetSortedDataRows(False)
                If r.Visible And r.CanBeSelected Then
                    row = r
                    Exit For
                End If
            Next
            If row IsNot Nothing Then
                grid.SelectedRows.Add(row)
                row.BringIntoView()
            End If
        End If
    End Sub

    Private Sub B_ExportExcel()
        ' If the permission check itself throws, the error is logged and nothing is exported.
        Try
            If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.GartaroState.CurrentUser, GARTAROState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(GARTAROState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Return
        End Try
        ' The Lite edition always prints the grid report instead of showing the export form.
        If GALRIRIX.GARTARO.Common.Common.g_IsLite Then
            DoPrint("GridReport")
            Return
        End If
        Dim export As New GARTARO.Data.CS.Documents.ExportExcel.FormExportExcel
        If export.ShowDialog(GARTAROState.MainForm) = DialogResult.OK Then
            ' ExportType "0" also means the grid report; any other type builds a workbook through
            ' the export controller.
            If export.exportExcelModel.ExportType = "0" Then
                DoPrint("GridReport")
                Return
            End If
            ' DirectCast requires GARTAROBaseController.Instance to be a MainMenuController.
            ' Otherwise it throws, and DoCommand's handler shows the error.
            DirectCast(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.ExportFromAuditDoExportToExcel)
            Dim transactionExcelTable = New GARTARO.Data.CS.Documents.ExportExcel.TransactionExcelTable(Global.CreditorClaims.GartaroState.AppContext, export.exportExcelModel)
            Dim exportExcelController = New GARTARO.Data.CS.Documents.ExportExcel.ExportExcelController(GARTAROState.MainForm, transactionExcelTable)
            Dim progress = New FormProgress("Генерация документа", exportExcelController)
            ' Generation starts before the modal progress form is shown for the same controller.
            exportExcelController.StartGeneratingProcess()
            progress.ShowDialog(GARTAROState.MainForm)
        End If
    End Sub

    ''' <summary>The list as the grid's report ("Параметры отчёта": its records chosen in the filter first).</summary>
    Protected Overrides Sub DoPrint(ByVal command As String)
        ' For "ReportParams" the filter dialog must be confirmed first; a cancel or a failed
        ' permission check ends printing. Any other command exports the grid report at once.
        If command = "ReportParams" AndAlso Not B_OpenFormAccountSummaryFiltersDialog() Then Return
        WinFormsHelpers.ExportGridReport(GARTAROState.GridContentView.ContentViewGrid.Grid)
    End Sub

    ''' <summary>
    ''' The one entry point for every section command, including the Refresh and ResizeCtrl calls
    ''' made by the handlers above. Names not handled here, such as Refresh, go to the host's
    ''' DoCommand.
    ''' </summary>
    Public Overrides Sub DoCommand(commandName As String)

        ' Disabled commands are ignored before the cursor changes.
        If Not EnabledCommand(commandName) Then Return
        GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
        ' Any exception from a handler is shown in an error box, and Finally always puts the
        ' default cursor back.
        Try
            Select Case commandName

                ' BInsert creates a transfer, the same as NewAccountTransactionTransfer.
                Case "BInsert"
                    CreateTransfer()

                Case "OpenFormAccountSummaryFiltersDialog"
                    B_OpenFormAccountSummaryFiltersDialog()

                ' The Enter key, a double click and the properties command all open the selected
                ' record.
                Case "AccountTransactionProps", "BEnter", "DClick"
                    B_AccountTransactionProps()

                Case "NewAccountTransactionIncome"
                    CreateIncome()

                Case "NewAccountTransactionOutcome"
                    CreateOutcome()

                Case "NewAccountTransactionTransfer"
                    CreateTransfer()

                Case "NewAccountTransactionEfrsbOutcome"
                    CreateEfrsbOutcome()

                Case "NewAccountTransactionNewspaperOutcome"
                    CreateNewspaperOutcome()

                Case "NewAccountTransactionPostOutcome"
                    CreatePostOutcome()

                Case "NewAccountTransactionLivingWageOutcome"
                    CreateLivingWageOutcome()

                Case "AccountTransactionCopy"
                    CloneRecord()

                Case "OpenCashAccountProps"
                    PresentCashAccount()

                Case "OpenDebtorAccountProps"
                    BPresentAccountDebt()

                Case "OpenDepositAccountProps"
                    PresentDepositAccount()

                Case "OpenManagerAccountProps"
                    PresentManagerAccount()

                Case "OpenPledgeAccountProps"
                    PresentPledgeAccount()

                Case "AccountGroupList"
                    ' The group list form is disposed after it closes, and the grid is refreshed
                    ' whatever the form returned.
                    Using groups As New AccountGroupListForm(GARTAROState.ManProcId)
                        groups.ShowDialog(GARTAROState.MainForm)
                    End Using
                    DoCommand("Refresh")

                Case "ResetSearch"
                    GARTAROState.GridContentView.ResetSearch()

                Case "HighlightFirstGridRow"
                    B_HighlightFirstGridRow()

                Case "ResizeCtrl"
                    ResizeCommentColumn()

                Case "ExportExcel"
                    B_ExportExcel()

                Case Else
                    MyBase.DoCommand(commandName)
            End Select
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        Finally
            GAppContext.Instance.MainForm.Cursor = Cursors.Default
        End Try
    End Sub


End Class
End Namespace
