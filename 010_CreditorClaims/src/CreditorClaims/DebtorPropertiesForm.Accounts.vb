' Runs the accounts tab of the debtor properties form. AccountRows holds AccountListItem wrappers,
' each pairing an account row from DebtorAccountData with its bank contact row. RefreshAccountList
' builds the ListView only from AccountRows, filtered by the search box. So the add, edit, delete
' and import handlers first change DebtorAccountData and AccountRows, and only then rebuild the
' list and reset the button states. Add, edit and delete start with the same enterprise permission
' check, and delete and import save the dataset through DeptorAccountBO.UpdateAll. The handlers in
' the report region each forward to ShowAccountsReport with one AccountsOperation value.
Imports DM = GARTARO.Domain

Imports GARTARO.UserPermission
Imports GARTARO.Common.CS

Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.UIBase

Imports GARTARO.Data.CS.Debtor.Forms
Imports GARTARO.Data.CS.Debtor.Model
Imports GARTARO.Data.CS.ImportBankAccount
Imports GARTARO.Data.CS.ImportBankAccount.Validation
Imports GARTARO.Data.CS.ImportBankAccount.Forms
Imports GARTARO.Domain.Debtor.BankAccount
Imports Interop.Datamart

Namespace CreditorClaims
Partial Public Class DebtorPropertiesForm
  Inherits System.Windows.Forms.Form
  Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Debtors.IExternalDebtor

  ' GetSystemMenu and EnableMenuItem: DebtorPropertiesForm.vb.

  Friend WithEvents txtNote As System.Windows.Forms.TextBox
  Friend WithEvents btnAccountDel As System.Windows.Forms.Button
  Friend WithEvents tbSearchDebtorAccount As System.Windows.Forms.TextBox

  ''' <summary>
  ''' настройка вкладки со счетами
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub SetActionButtonsEnabled()
    ' The delete, properties and type buttons need a selected row. RefreshAccountList clears the
    ' items and drops the selection, so this runs again after every rebuild.
    Dim enabled = lstAccounts.SelectedIndices.Count > 0
    btnAccountDel.Enabled = enabled
    btnAccountProps.Enabled = enabled
    mnuBtnAccountType.Enabled = enabled
  End Sub

  ''' <summary>
  ''' Загрузка списка  со счетами
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub ReloadAccounts()
    AccountRows.Clear()
    ' Contacts for the whole debtor come from one call and are matched in memory. An account whose
    ' account_contact_id has no match gets a Nothing contact and falls back to the bank name
    ' stored on its own row.
    Dim debtorContact = BO.ContactBO.GetContactByAccountContactID(DebtorAccountId)

    ' This only refills AccountRows, so callers must call RefreshAccountList afterwards for the
    ' change to show.
    For Each acc As DeptorAccountDS.DeptorAccountRow In DebtorAccountData.DeptorAccount
      Dim contact = debtorContact.Contact.Rows.Cast(Of ContactDS.ContactRow).FirstOrDefault(Function(cont) cont.contact_id = acc.account_contact_id)
      AccountRows.Add(New AccountListItem(acc, contact))
    Next
  End Sub

  ''' <summary>
  ''' Функция получения строки поиска
  ''' </summary>
  ''' <remarks></remarks>
  Private Function GetSearchText() As String
    ' The grey hint text the search box shows when empty counts as no search. Without this, the
    ' hint would filter out every account.
    If Not String.IsNullOrEmpty(tbSearchDebtorAccount.Text) AndAlso tbSearchDebtorAccount.Text <> "Введите наименование банка или номер счета" Then
      Return tbSearchDebtorAccount.Text
    End If
    Return String.Empty
  End Function

  ''' <summary>
  ''' Загрузка списка счетов в зависимости от поиска
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub RefreshAccountList()
    ' The list is rebuilt from scratch each time, so sort order is reapplied by the ListView but
    ' the selection is lost.
    lstAccounts.Items.Clear()

    Dim searchedAccounts As IEnumerable(Of AccountListItem) = AccountRows
    Dim searchStr As String = GetSearchText()

    ' The search is a case-insensitive substring match on either the bank name or the account
    ' number. For example, search text "12" matches account "0012345". The query is deferred and
    ' is only evaluated by the loop below.
    If Not String.IsNullOrEmpty(searchStr) Then
      searchStr = searchStr.ToLower()
      searchedAccounts = (From acc In AccountRows
                          Where acc.GetBankName.ToLower.Contains(searchStr) OrElse
                          acc.GetAccount.ToLower.Contains(searchStr))
    End If

    For Each acc In searchedAccounts
      ' Tag keeps the underlying account row so a list item can be mapped back to its data row.
      Dim item = New ListViewItem(acc.GetBankName) With {.Tag = acc.GetDebtorAccountRow}
      item.SubItems.Add(acc.GetAccount)
      item.SubItems.Add(acc.GetAccountType)
      ' Active accounts are shown in bold in the bank and account columns; SubItems(0) is the
      ' item's own text cell. A new Font is created for each active item.
      If acc.GetIsActive Then
        Dim newFont = New Drawing.Font(item.Font, Drawing.FontStyle.Bold)
        item.Font = newFont
        item.SubItems(0).Font = newFont
        item.SubItems(1).Font = newFont
      End If
      ' Closed accounts are greyed in the same two columns, and an account can be both bold and
      ' grey. The type column keeps its default look.
      If acc.GetIsClose Then
        item.SubItems(0).ForeColor = Drawing.Color.Gray
        item.SubItems(1).ForeColor = Drawing.Color.Gray
      End If
      lstAccounts.Items.Add(item)
    Next
  End Sub

  ''' <summary>
  ''' двойной клик по счету открывает его на редактирование
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Private Sub OnAccountDoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstAccounts.DoubleClick
    ' Reusing the edit button means a double click passes the same permission check and opens the
    ' same dialog as the properties button.
    btnAccountProps.PerformClick()
  End Sub

  Private Sub OnSelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstAccounts.SelectedIndexChanged
    Me.SetActionButtonsEnabled()
    Me.UpdateNoteText()
  End Sub

  ''' <summary>
  ''' сортировка счетов по кликам
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub OnColumnHeaderClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstAccounts.ColumnClick
    ' Clicking the current sort column flips its order, and a different column starts ascending.
    ' For example, column 1 ascending, click 1 gives descending, then click 2 gives column 2
    ' ascending. Sort is called only after the state is updated so the new column and order apply.
    If e.Column = LoaderHelper.SortColumn Then
      If LoaderHelper.Order = SortOrder.Ascending Then
        LoaderHelper.Order = SortOrder.Descending
      Else
        LoaderHelper.Order = SortOrder.Ascending
      End If
    Else
      LoaderHelper.SortColumn = e.Column
      LoaderHelper.Order = SortOrder.Ascending
    End If

    lstAccounts.Sort()
  End Sub

  ''' <summary>
  ''' Кнопка Сменить назначение счета
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Private Sub OnAccountTypeMenuItemClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

    'Переведем индекс меню в normalized-тип
    Dim mnuItem = TryCast(sender, ToolStripMenuItem)
    ' The clicked item's position in the drop-down picks the type: 0 Base, 1 Earnest, 2 Pledge.
    ' The menu is hidden before any message box appears.
    Dim i As Integer = -1
    If Not mnuItem Is Nothing Then
      i = mnuBtnAccountType.Menu.Items.IndexOf(mnuItem)
    End If
    mnuBtnAccountType.Menu.Hide()

    Dim accType As DBCommon.AccountTypeEnum
    Select Case i
      Case 0
        accType = DBCommon.AccountTypeEnum.Base
      Case 1
        accType = DBCommon.AccountTypeEnum.Earnest
      Case 2
        accType = DBCommon.AccountTypeEnum.Pledge
    End Select

    'Проверим наличие транзакции по этому счету - если транзакции имеются, то начинку перенести нельзя
    Dim account = GetSelectedAccount(0, False)
    If account.Isaccount_typeNull OrElse account.account_type <> accType Then
      Dim msg = "Нельзя изменить назначение счета, так как в учетной группе {0} зарегистрированы денежные операции."
      If ValidateAccountType(msg) Then
        SetAccountType(accType)
      End If
    End If

  End Sub

  Private Sub OnAddAccountClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AccountAddButton.Click
    Try
      ' In enterprise mode the user needs Create permission in the project group. Any exception
      ' from the check is treated as missing access, and the handler stops.
      If (Common.g_IsEnterprise AndAlso _
          Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create)) Then
        Alert.Warning(Me, PermissionChecker.NotEnoughAccessLevel())
        Exit Sub
      End If
    Catch ex As Exception
      Alert.Warning(Me, PermissionChecker.NotEnoughAccessLevel())
      Exit Sub
    End Try

    Dim fda As DebtorAccountBridge = New DebtorAccountBridge()

    ' The dialog works on the shared DebtorAccountData, so after OK the new row is looked up there
    ' by comparing deptor_account_id, as a string, with the dialog's DebtorBankAccountId.
    Dim debtorAccountAddForm = New FormDebtorAccount(LicenseService.License.license_id, Global.CreditorClaims.GartaroState.MaxSupportDate,
      fda, Me.DebtorAccountData, Me.GARTAROState.ManProcId, Me.DebtorAccountId, False)

    If debtorAccountAddForm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
      Dim debtorBankAccount = debtorAccountAddForm.DebtorBankAccount
      Dim newAccount = DebtorAccountData.DeptorAccount.FirstOrDefault(Function(p) p.deptor_account_id.ToString = debtorBankAccount.DebtorBankAccountId)
      ShowAccountStatusChangedInfo(newAccount)

      ' The bank contact is loaded by the new row's account_contact_id; only the first contact row
      ' is used, and Nothing if there is none. The item goes into AccountRows so the refresh below
      ' shows it.
      Dim debtorContactBO = BO.ContactBO.GetById(newAccount.account_contact_id, Nothing)
      Dim contact As ContactDS.ContactRow = Nothing
      If Not debtorContactBO Is Nothing AndAlso debtorContactBO.Contact.Any Then
        contact = debtorContactBO.Contact(0)
      End If

      AccountRows.Add(New AccountListItem(newAccount, contact))
    End If

    ' The list is rebuilt even when the dialog is cancelled.
    RefreshAccountList()
    SetActionButtonsEnabled()
  End Sub

  Private Sub OnEditAccountClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAccountProps.Click
    Try
      If (Common.g_IsEnterprise AndAlso _
          Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update)) Then
        Alert.Warning(Me, PermissionChecker.NotEnoughAccessLevel())
        Exit Sub
      End If
    Catch ex As Exception
      Alert.Warning(Me, PermissionChecker.NotEnoughAccessLevel())
      Exit Sub
    End Try

    Dim selectedAccount = GetSelectedAccount(0, False)

    Dim fda As DebtorAccountBridge = New DebtorAccountBridge()
    ' The dialog edits a domain object built from the selected row instead of the row itself, with
    ' the same constructor arguments as in add.
    Dim debtorBankAccount As DM.Debtor.BankAccount.DebtorBankAccount = DebtorAccountHelper.GetDebtorBankAccount(selectedAccount)
    Dim debtorAccountEditForm = New FormDebtorAccount(LicenseService.License.license_id, Global.CreditorClaims.GartaroState.MaxSupportDate, fda, _
      DebtorAccountData, Me.GARTAROState.ManProcId, Me.DebtorAccountId, False)

    debtorAccountEditForm.DebtorBankAccount = debtorBankAccount

    If debtorAccountEditForm.ShowDialog() = DialogResult.OK Then
      Dim newDebtorBankAccount As DM.Debtor.BankAccount.DebtorBankAccount = debtorAccountEditForm.DebtorBankAccount

      ' The status info is shown only when the saved domain object's bank account status differs
      ' from what the row holds.
      If IsBankAccountStatusMismatch(newDebtorBankAccount, selectedAccount) Then
        ShowAccountStatusChangedInfo(selectedAccount)
      End If

      ' The bank may have changed, so the list item gets the bank contact loaded again.
      Dim debtorContactBO = BO.ContactBO.GetById(selectedAccount.account_contact_id, Nothing)
      Dim contact As ContactDS.ContactRow = Nothing
      If Not debtorContactBO Is Nothing AndAlso debtorContactBO.Contact.Any Then
        contact = debtorContactBO.Contact(0)
      End If
      ' The old item is found by reference identity with the row and replaced at the same index,
      ' so its place in AccountRows stays the same.
      Dim oldItem = AccountRows.FirstOrDefault(Function(p) p.GetDebtorAccountRow Is selectedAccount)
      If Not oldItem Is Nothing Then
        AccountRows(AccountRows.IndexOf(oldItem)) = New AccountListItem(selectedAccount, contact)
      End If
    End If

    RefreshAccountList()
    SetActionButtonsEnabled()
    ' The rebuild cleared the selection, so the note is set from the edited row directly.
    txtNote.Text = GetAccountNote(selectedAccount)
  End Sub

  Private Sub OnDeleteAccountClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAccountDel.Click
    Try
      If (Common.g_IsEnterprise AndAlso _
          Not PermissionChecker.IsOperationAvailable(Global.CreditorClaims.GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Delete)) Then
        Alert.Warning(Me, PermissionChecker.NotEnoughAccessLevel())
        Exit Sub
      End If
    Catch ex As Exception
      Alert.Warning(Me, PermissionChecker.NotEnoughAccessLevel())
      Exit Sub
    End Try

    ' Two checks must pass before deleting: the account group must have no money operations, and
    ' the account itself must have no transactions.
    Dim msg = "Нельзя удалить счет, так как в учетной группе {0} зарегистрированы денежные операции."
    If Not ValidateAccountType(msg) Then
      Exit Sub
    End If

    Dim lastIndex As Integer = 0
    Dim isLast As Boolean = False
    Dim acc = GetSelectedAccount(lastIndex, isLast)

    Dim account_transactions = BO.AccountTransactionBO.GetByDebtorAccountId(acc.deptor_account_id, Nothing)
    ' Any linked record in the money movement section blocks the deletion with an info message.
    If account_transactions.AccountTransaction.Count > 0 Then
      Alert.Info(Me, "Нельзя удалить выбранный счёт, т.к. имеются связанные с ним записи в разделе ""Движение средств""")
      Exit Sub
    End If

    If Alert.YesNo(Me, String.Format("Удалить выбранный счет из списка расчетных счетов {0}?", IIf(HasChanges, "гражданина", "предприятия"))) Then
      ' The list item is found by id and removed before acc.Delete(). After Delete the ADO.NET row
      ' is in the Deleted state and reading its columns throws, so the reverse order would fail
      ' here.
      Dim debtorAccount = AccountRows.FirstOrDefault(Function(p) p.GetDebtorAccountRow.deptor_account_id = acc.deptor_account_id)
      If Not debtorAccount Is Nothing Then
        AccountRows.Remove(debtorAccount)
      End If

      acc.Delete()

      ' Delete only marks the row, and UpdateAll writes the whole dataset, including this
      ' deletion.
      BO.DeptorAccountBO.UpdateAll(DebtorAccountData)

      RefreshAccountList()
      SetActionButtonsEnabled()

      If lstAccounts.Items.Count > 0 Then
        ' When isLast is set and lastIndex is above zero, the index steps back one because the
        ' list is now one item shorter. For example, with 5 items and lastIndex 4, index 3 is
        ' selected in the 4 remaining items.
        If isLast AndAlso lastIndex > 0 Then
          lastIndex -= 1
        End If
        lstAccounts.Items(lastIndex).Focused = True
        lstAccounts.Items(lastIndex).Selected = True
        lstAccounts.EnsureVisible(lastIndex)
      End If
    End If

  End Sub

  Private Sub OnSearchBoxEnter(ByVal sender As Object, ByVal e As EventArgs) Handles tbSearchDebtorAccount.Enter
    ' Entering the box removes the hint. Changing Text raises TextChanged and rebuilds the list;
    ' the result is the full list either way, because GetSearchText ignores the hint.
    If tbSearchDebtorAccount.Text = "Введите наименование банка или номер счета" Then
      tbSearchDebtorAccount.Text = String.Empty
    End If
  End Sub

  Private Sub OnSearchBoxLeave(ByVal sender As Object, ByVal e As EventArgs) Handles tbSearchDebtorAccount.Leave
    ' The hint returns only when the box is left empty, so a real search term stays in place.
    If String.IsNullOrEmpty(tbSearchDebtorAccount.Text) Then
      tbSearchDebtorAccount.Text = "Введите наименование банка или номер счета"
    End If
  End Sub

  Private Sub OnSearchTextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tbSearchDebtorAccount.TextChanged
    ' Every text change, each keystroke included, rebuilds the whole list.
    RefreshAccountList()
  End Sub

  Private Sub OnImportAccountsClick(sender As Object, e As EventArgs) Handles btnImportAccounts.Click
    Dim importAccountsForm As New ImportAccountForm()
    If importAccountsForm.ShowDialog(Me) = DialogResult.OK Then
      ' Accounts are read by ImportAccountsFromBufferExcel only after the import form returns OK.
      ' An empty result ends the handler with no changes.
      Dim importedAccounts = (New ImportAccountsFromBufferExcel()).ImportFromBuffer().ToArray()
      If importedAccounts.Any Then

        CType(GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(DMStatisticSections.Import_DebtorAccounts)

        ' Bank recognition fills in bank data on the imported accounts from the link in Settings
        ' before validation runs.
        Dim bankRecognition = New BankRecognition(Settings.Instance.RbnkLink)
        bankRecognition.RecognizeAndFillBanks(importedAccounts)

        ' Imported accounts are grouped by validation status against the existing
        ' DebtorAccountData. If any data is invalid, the user gets a correction form; it is the
        ' full form with the editing arguments when the Invalid group is not empty, and the plain
        ' form otherwise. The form's result decides whether the import continues.
        Dim sortedByValidationAccounts As New DebtorAccountSortedByValidationCollection(Me.DebtorAccountData, importedAccounts)
        Dim isDataValidated As Boolean = Not sortedByValidationAccounts.HasInvalidData
        If Not isDataValidated Then
          If sortedByValidationAccounts(ValidationStatus.Invalid).Any() Then
            Dim fda = New DebtorAccountBridge()
            isDataValidated = DebtorAccountValidationHelper.ShowInvalidAccountDataForm(sortedByValidationAccounts,
                                                                                       LicenseService.License.license_id, Global.CreditorClaims.GartaroState.MaxSupportDate, fda, Me.DebtorAccountData, Me.GARTAROState.ManProcId, Me.DebtorAccountId, Me)
          Else
            isDataValidated = DebtorAccountValidationHelper.ShowInvalidAccountDataForm(sortedByValidationAccounts, Me)
          End If
        End If

        If isDataValidated Then
          ' Status preparation and UpdateStatuses run before FillByDebtorAccounts, so the Correct
          ' group is final when it is copied into the dataset. Only that group is added.
          DebtorAccountValidationHelper.PrepareLiquidatedBankStatuses(sortedByValidationAccounts)
          DebtorAccountValidationHelper.PrepareUnknownStatuses(sortedByValidationAccounts)
          sortedByValidationAccounts.UpdateStatuses()

          DebtorAccountHelper.FillByDebtorAccounts(Me.DebtorAccountData, sortedByValidationAccounts(ValidationStatus.Correct), Me.DebtorAccountId)
          BO.DeptorAccountBO.UpdateAll(Me.DebtorAccountData)

          ' After a bulk import, AccountRows is rebuilt from the dataset instead of being patched,
          ' and the list is then refreshed.
          Me.ReloadAccounts()
          RefreshAccountList()
          SetActionButtonsEnabled()
        End If
      End If
    End If
  End Sub

  Private Sub OnListKeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
    ' Handled on the form, so Delete acts only on the accounts tab with a selected item. Nothing
    ' is passed for the sender and arguments, which the delete handler does not read.
    If e.KeyCode = Keys.Delete AndAlso tabProps.SelectedTab.Equals(tabAccount) AndAlso lstAccounts.SelectedItems.Count > 0 Then
      OnDeleteAccountClick(Nothing, Nothing)
    End If
  End Sub

#Region "Местные методы приведения к ShowAccountsReport"

  ''' <summary>
  ''' Each event handler here forwards to a Request method, which calls ShowAccountsReport with one
  ''' AccountsOperation value.
  ''' </summary>
  Private Sub OnGetStateEvent(sender As Object, e As EventArgs)
    RequestGetState()
  End Sub

  Private Sub RequestGetState()
    ShowAccountsReport(AccountsOperation.GetState)
  End Sub

  Private Sub OnGetUnknownAccountsEvent(sender As Object, e As EventArgs)
    RequestGetUnknownAccounts()
  End Sub

  Private Sub RequestGetUnknownAccounts()
    ShowAccountsReport(AccountsOperation.GetUnknownAccounts)
  End Sub

  Private Sub OnRefreshStateEvent(sender As Object, e As EventArgs)
    RequestRefreshState()
  End Sub

  Private Sub RequestRefreshState()
    ' Refresh asks ShowAccountsReport for the same GetState operation as RequestGetState.
    ShowAccountsReport(AccountsOperation.GetState)
  End Sub

  Private Sub OnCloseAddAccountsEvent(sender As Object, e As EventArgs)
    RequestCloseAddAccounts()
  End Sub

  Private Sub RequestCloseAddAccounts()
    ShowAccountsReport(AccountsOperation.CloseAddAccounts)
  End Sub

  Private Sub OnBlockAccountsEvent(sender As Object, e As EventArgs)
    RequestBlockAccounts()
  End Sub

  Private Sub RequestBlockAccounts()
    ShowAccountsReport(AccountsOperation.BlockAccounts)
  End Sub

  Private Sub OnCloseUnknownAccountsEvent(sender As Object, e As EventArgs)
    RequestCloseUnknownAccounts()
  End Sub

  Private Sub RequestCloseUnknownAccounts()
    ShowAccountsReport(AccountsOperation.CloseUnknownAccounts)
  End Sub

  Private Sub OnBlockUnknownAccountsEvent(sender As Object, e As EventArgs)
    RequestBlockUnknownAccounts()
  End Sub

  Private Sub RequestBlockUnknownAccounts()
    ShowAccountsReport(AccountsOperation.BlockUnknownAccounts)
  End Sub

  Private Sub OnAboutClosedAccountsEvent(sender As Object, e As EventArgs)
    RequestAboutClosedAccounts()
  End Sub

  Private Sub RequestAboutClosedAccounts()
    ' The event handler passes GetState, while the Shown handler below passes AboutClosedAccounts.
    ShowAccountsReport(AccountsOperation.GetState)
  End Sub

  Private Sub OnAboutClosedAccountsShown(sender As Object, e As EventArgs)
    RequestAboutClosedAccountsShown()
  End Sub

  Private Sub RequestAboutClosedAccountsShown()
    ShowAccountsReport(AccountsOperation.AboutClosedAccounts)
  End Sub

#End Region

  ''' <summary>
  ''' таблица счетов для отображения в гриде
  ''' </summary>
  Private Class AccountListItem
    ''' <summary>
    ''' Wraps one account row and its optional bank contact. Its properties supply the list columns
    ''' and the search fields, and GetDebtorAccountRow gives back the row object itself for
    ''' reference comparisons.
    ''' </summary>
    Private _debtorAccountRow As DeptorAccountDS.DeptorAccountRow
    Private _contactRow As ContactDS.ContactRow

    Public ReadOnly Property GetDebtorAccountRow() As DeptorAccountDS.DeptorAccountRow
      Get
        Return _debtorAccountRow
      End Get
    End Property

    Public ReadOnly Property GetBankName() As String
      Get
        ' Bank name precedence: the contact's shortname; the contact's full name when shortname is
        ' null or empty; the row's bank_fullname when there is no contact; else an empty string.
        ' For example, a contact with shortname "" and full name "Bank X" gives "Bank X".
        If Not _contactRow Is Nothing Then
          If _contactRow.IsshortnameNull OrElse String.IsNullOrEmpty(_contactRow.shortname) Then
            Return _contactRow.ContactFullName
          Else
            Return _contactRow.shortname
          End If
        ElseIf Not _debtorAccountRow Is Nothing Then
          If _debtorAccountRow.Isbank_fullnameNull Then
            Return String.Empty
          Else
            Return _debtorAccountRow.bank_fullname
          End If
        End If
        Return String.Empty
      End Get
    End Property

    Public ReadOnly Property GetAccount() As String
      Get
        ' This returns an empty string, never Nothing, for a null account, so the search's ToLower
        ' call is always safe to run.
        If Not _debtorAccountRow Is Nothing Then
          If _debtorAccountRow.IsaccountNull Then
            Return String.Empty
          Else
            Return _debtorAccountRow.account
          End If
        End If
        Return String.Empty
      End Get
    End Property

    Public ReadOnly Property GetAccountType() As String
      Get
        'строка назначения счета
        If Not _debtorAccountRow Is Nothing AndAlso Not _debtorAccountRow.Isaccount_typeNull Then
          ' An account_type outside the three known values gives an empty type column.
          Select Case _debtorAccountRow.account_type
            Case DBCommon.AccountTypeEnum.Base
              Return "Основной"
            Case DBCommon.AccountTypeEnum.Earnest
              Return "Для задатков"
            Case DBCommon.AccountTypeEnum.Pledge
              Return "Залоговый"
          End Select
        End If
        Return String.Empty
      End Get
    End Property

    Public ReadOnly Property GetIsActive() As Boolean
      Get
        If Not _debtorAccountRow Is Nothing Then
          ' A null is_active flag counts as not active, so such rows are not bold.
          Return Not _debtorAccountRow.Isis_activeNull AndAlso _debtorAccountRow.is_active
        Else
          Return False
        End If
      End Get
    End Property

    Public ReadOnly Property GetIsClose() As Boolean
      Get
        If Not _debtorAccountRow Is Nothing Then
          ' A null is_close flag counts as open, so such rows are not greyed.
          Return (Not _debtorAccountRow.Isis_closeNull AndAlso _debtorAccountRow.is_close)
        Else
          Return False
        End If
      End Get
    End Property

    ''' <summary>
    ''' конструктор
    ''' </summary>
    ''' <param name="account">счет в таблице</param>
    ''' <param name="contact">банк</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal account As DeptorAccountDS.DeptorAccountRow, ByVal contact As ContactDS.ContactRow)
      ' The contact can be Nothing when no bank contact matched; GetBankName then uses the row's
      ' stored bank name.
      Me._debtorAccountRow = account
      Me._contactRow = contact
    End Sub
  End Class

End Class
End Namespace
