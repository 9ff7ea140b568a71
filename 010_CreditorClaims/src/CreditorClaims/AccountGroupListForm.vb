' Lists the account groups of one manager procedure in a list view, showing each group's remaining
' balance, and lets the user create, edit or delete groups or mark one as the main account. The
' procedure id passed to the constructor drives every load. InitView rebuilds the list from
' AccountBO after each change and records the main account id, which AdjustLayout and the assign
' button's visibility then read. Create, delete and assign first check enterprise permissions
' against the project group loaded in the constructor. Editing opens a group properties dialog for
' deposit-type accounts and the general account dialog for all others.
Imports GARTARO.Common.CS
Imports GARTARO.Data.CS
Imports GARTARO.Data.CS.Account.Model
Imports GARTARO.Data.CS.ImportBankStatement.Model
Imports GARTARO.Domain
Imports GARTARO.UserPermission
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Common

Namespace CreditorClaims
Public Class AccountGroupListForm
    ''' <summary>
    ''' Procedure whose accounts are listed; it stays Guid.Empty when only the parameterless
    ''' constructor is used.
    ''' </summary>
    Private mManProcId As Guid
    'Represents the ID of the main account.
    Private mMainAccountId As Guid = Guid.Empty
    ''' <summary>
    ''' Loaded only in enterprise mode and otherwise left as Nothing; the permission checks that
    ''' pass it also run only in enterprise mode.
    ''' </summary>
    Private ReadOnly mProjectGroup As ProjectGroup

    Public Sub New()
        MyBase.New()

        '    Этот вызов является обязательным для конструктора.
        InitializeComponent()

        ' Reports a screen view named after the form caption, which InitializeComponent has
        ' already set.
        GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance().SendScreen(Text)
    End Sub

    Public Sub New(manProcId As Guid)
        ' Chains to the default constructor so the designer controls and the analytics call run
        ' before the fields are set.
        Me.New()

        mManProcId = manProcId
        If GALRIRIX.GARTARO.Common.Common.g_IsEnterprise Then
            mProjectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(mManProcId)
        End If
    End Sub

    Private Sub FormAccountList_Load(sender As Object, e As EventArgs) Handles Me.Load

        Try
            ' Moves the form 120 pixels left and 80 up before the list is filled; any error during
            ' loading is shown and the form closes.
            Left -= 120
            Top -= 80

            InitView()

        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Close()
        End Try
    End Sub

    Private Sub AdjustLayout(accountDs As AccountDS)

        ' When a main account exists, the list moves up to Top 5 and grows by the freed space, and
        ' the buttons move up by the same amount. For example, a list at Top 45 gives a difference
        ' of 40, so the list becomes 40 pixels taller.
        If mMainAccountId <> Guid.Empty Then
            Dim lTopDif As Integer = ctlList.Top
            ' Сдвигаемся вверх
            ctlList.Top = 5
            lTopDif -= ctlList.Top
            ctlList.Height += lTopDif
            btnCancel.Top -= lTopDif
            btnDelete.Top -= lTopDif
            btnEdit.Top -= lTopDif
            btnNew.Top -= lTopDif
            btnAssignDeptorAccountGroup.Top -= lTopDif
            pnlCreateDebtorAccountGroup.Visible = False
        End If
    End Sub

    Private Sub InitView()

        ' Remembers the selected position so the same row index can be reselected after the list
        ' is rebuilt.
        Dim index = 0
        If ctlList.SelectedIndices.Count > 0 Then
            index = ctlList.SelectedIndices(0)
        End If

        ctlList.Items.Clear()

        Dim lAccDS As AccountDS = AccountBO.GetAll(mManProcId)

        For Each aAccRow As AccountDS.AccountRow In lAccDS.Account.Rows

            Dim lLvi As New ListViewItem
            lLvi.Text = DBCommon.StringDBValue(aAccRow, "account_name", DBCommon.DBTypeEnum.Str)

            ' The balance is computed as of the latest possible date, so every transaction counts.
            Dim lAmount As Decimal = AccountBO.CalculateRestAmount(aAccRow.account_id, Date.MaxValue.Date)

            ' Deposit-type groups add the procedure's total deposit balance on top of their own
            ' rest amount.
            If Not aAccRow.Isaccount_groupNull AndAlso aAccRow.account_group = CType(AccountTypeEnum.DepositAccount, Integer) Then
                lAmount = CDec(lAmount + AccountGroupInfoHelper.GetBalanceSumByType(mManProcId, AccountTypeEnum.DepositAccount))
            End If

            lLvi.SubItems.Add(Util.FormatCurrency(lAmount))

            ' The edit, delete, assign and selection handlers all read this account id back from
            ' Tag.
            lLvi.Tag = aAccRow.account_id
            Dim lItem As ListViewItem = ctlList.Items.Add(lLvi)

            ' Bold row for main client account
            If IsMainAccount(aAccRow) Then
                mMainAccountId = aAccRow.account_id

                ' The bold font is applied to the item and to both subitems so the name and amount
                ' columns match.
                Dim BoldFont As New Font(lItem.Font, FontStyle.Bold)
                lItem.Font = BoldFont
                lItem.SubItems(0).Font = BoldFont
                lItem.SubItems(1).Font = BoldFont
            End If
        Next

        ' Проверим, есть ли основной счёт
        btnAssignDeptorAccountGroup.Visible = mMainAccountId = Guid.Empty
        lblDeptorAccountGroupNotFound.Visible = mMainAccountId = Guid.Empty

        If ctlList.Items.Count > 0 Then
            ' If the old index is now past the end, the first row is selected instead. For
            ' example, with index 3 selected and only 3 items left after a delete, row 0 is
            ' selected.
            If ctlList.Items.Count <= index Then index = 0
            ctlList.Items(index).Selected = True
        End If
        AdjustLayout(lAccDS)
    End Sub

    ''' <summary>
    ''' Returns True only when is_main is set and account_group is non-null and equal to
    ''' AccountingGroupsEnum.MainAccount; a null group gives False whatever is_main holds.
    ''' </summary>
    Private Function IsMainAccount(accountRow As AccountDS.AccountRow) As Boolean
        Dim lRes As Boolean = False

        Dim lIsMain As Boolean = accountRow.is_main
        If Not accountRow.Isaccount_groupNull Then
            Dim lMainAccGroup As Integer = CType(AccountingGroupsEnum.MainAccount, Integer)
            If accountRow.account_group = lMainAccGroup Then
                lRes = True
            End If
        End If

        Return lIsMain AndAlso lRes
    End Function

    Private Sub FormAccountList_btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        If (Common.g_IsEnterprise) Then
            Try
                ' Creation needs the Create right for the project group; a denied check or a
                ' thrown exception returns before the dialog opens.
                If (Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, mProjectGroup, AppCommands.CommonEmployer.Create)) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
                Return
            End Try
        End If

        ' Guid.Empty as the account id opens the dialog for a new account; the list reloads only
        ' on OK.
        Dim form As New AccountDialog(Guid.Empty, mManProcId)
        If form.ShowDialog(Me) = DialogResult.OK Then
            InitView()
        End If
    End Sub

    Private Sub FormAccountList_btnEdit_Click(sender As Object, e As EventArgs) Handles btnEdit.Click
        ' Count is used as a Boolean here, so any non-zero selection count proceeds.
        If ctlList.SelectedItems.Count Then
            Dim lAccountId As Guid = CType(ctlList.SelectedItems(0).Tag, Guid)
            Dim lAccDs = AccountBO.GetById(lAccountId)
            Dim lAcc = lAccDs.Account(0)

            ' Deposit-type groups are edited through the group properties dialog. It is built from
            ' the debtor accounts of the procedure that owns the account, not from mManProcId.
            If Not lAcc.Isaccount_groupNull AndAlso lAcc.account_group = CInt(AccountTypeEnum.DepositAccount) Then
                Dim lManProc = ManagerProcedureBO.GetByManProcId(lAcc.manproc_id).ManagerProcedure(0)
                Dim lDeptorAccountDs As DeptorAccountDS = DeptorAccountBO.GetByDeptorId(lManProc.deptor_id)
                Dim form As New AccountGroupPropsForm(LicenseService.License.license_id, GartaroState.MaxSupportDate, lDeptorAccountDs, lManProc.deptor_id)
                form.Text = String.Format("{0} Залоговый", form.Text)
                form.AccountGroupInfo = AccountGroupInfoHelper.GetAccountGroupInfo(lAcc, lDeptorAccountDs)
                If form.ShowDialog = DialogResult.OK Then
                    ' On OK the dialog values are written back into both datasets, and both are
                    ' saved: the account first, then the debtor accounts.
                    AccountGroupInfoHelper.FillAccountGroupInfo(form.AccountGroupInfo, lAcc, lDeptorAccountDs)
                    AccountBO.Update(lAccDs)
                    DeptorAccountBO.UpdateAll(lDeptorAccountDs)
                    InitView()
                End If
            Else
                Dim form As New AccountDialog(lAccountId, mManProcId)
                If form.ShowDialog(Me) = DialogResult.OK Then
                    InitView()
                End If
            End If
        End If
    End Sub

    Private Sub FormAccountList_btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        If ctlList.SelectedItems.Count Then
            Dim lAccountId As Guid = CType(ctlList.SelectedItems(0).Tag, Guid)
            Dim lAccDs = AccountBO.GetById(lAccountId)
            Dim lAcc = lAccDs.Account(0)

            If Common.g_IsEnterprise Then
                Try
                    ' The permission check runs after the account row is loaded but before any
                    ' transaction check or deletion.
                    If (Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, mProjectGroup, AppCommands.CommonEmployer.Delete)) Then
                        Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                        Return
                    End If
                Catch ex As Exception
                    Alert.ShowErrorBox(ex)
                    Return
                End Try
            End If


            ' Deletion is blocked when the account has any transaction whose type is not 5. An
            ' account with no transactions, or only type-5 ones, goes on to the confirmation
            ' prompt.
            Dim tranDs = AccountTransactionBO.GetByAccountId(lAccountId)
            If tranDs.AccountTransaction.Count > 0 Then
                ' Проверяем, чтобы все записи были avans_transfer
                ' Т.к. проверка проводится при клике по кнопке 'Удалить', мы можем удалять
                ' счёт с единственной операцией передачи аванса
                Dim lIsAllAdvAmount As Boolean = True
                For Each tran In tranDs.AccountTransaction
                    If tran.transaction_type <> 5 Then
                        lIsAllAdvAmount = False
                        Exit For
                    End If
                Next
                If Not lIsAllAdvAmount Then
                    Alert.Warning(Nothing,
                                  String.Format(
                                      "По выбранной вами учётной группе ""{0}"" имеются денежные операции, поэтому её удаление невозможно",
                                      ctlList.SelectedItems(0).Text))
                    Return
                End If
            End If

            If Alert.YesNo(Me, String.Format("Вы уверены что хотите удалить учётную группу ""{0}""?", ctlList.SelectedItems(0).Text)) Then
                AccountBO.Delete(lAccountId)
                InitView()
            End If
        End If
    End Sub

    Private Sub FormAccountList_ctListDoubleClick(sender As Object, e As EventArgs) _
        Handles ctlList.DoubleClick
        ' Double-click reuses the edit handler, which does not read its sender or arguments.
        FormAccountList_btnEdit_Click(Nothing, Nothing)
    End Sub

    Private Sub FormAccountList_ctlListSelectedIndexChanged(sender As Object, e As EventArgs) _
        Handles ctlList.SelectedIndexChanged
        If ctlList.SelectedIndices.Count > 0 Then
            Dim item = ctlList.Items(ctlList.SelectedIndices(0))
            Dim hasDefault As Boolean = False
            Dim isDefaultMain As Boolean = False
            ' The selected row's account is fetched again to test whether its group is a value
            ' defined in AccountingGroupsEnum.
            If item.Tag IsNot Nothing Then
                Dim id = CType(item.Tag, Guid)
                Dim accDs = AccountBO.GetById(id)
                If Not accDs.Account(0).Isaccount_groupNull Then
                    Dim group = accDs.Account(0).account_group
                    If [Enum].IsDefined(GetType(AccountingGroupsEnum), accDs.Account(0).account_group) Then
                        ' Default account group
                        hasDefault = True
                    End If
                    If hasDefault Then
                        isDefaultMain = (group = 1)
                    End If
                End If
            End If

            ' Default groups cannot be deleted. The assign button stays enabled for custom groups
            ' and, among default groups, only for group value 1.
            btnDelete.Enabled = Not hasDefault
            btnAssignDeptorAccountGroup.Enabled = If(Not hasDefault, True, isDefaultMain)
        Else
            btnDelete.Enabled = False
            btnAssignDeptorAccountGroup.Enabled = False
        End If
    End Sub

    Private Sub btnAssignDeptorAccountGroup_Click(sender As Object, e As EventArgs) _
        Handles btnAssignDeptorAccountGroup.Click

        If (Common.g_IsEnterprise) Then
            Try
                ' In enterprise mode, marking the main account needs the Update right.
                If (Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, mProjectGroup, AppCommands.CommonEmployer.Update)) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
                Return
            End Try
        End If

        If ctlList.SelectedItems.Count > 0 Then
            Dim id = CType(ctlList.SelectedItems(0).Tag, Guid)
            ' InitView reloads the list so the bold row, button visibility and layout reflect the
            ' new main account.
            AccountBO.SetMainAccount(id)
            InitView()
        End If
    End Sub
End Class
End Namespace
