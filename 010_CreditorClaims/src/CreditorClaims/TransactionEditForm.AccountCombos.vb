' Drives the account pickers of a transaction edit form, where each debtor-account combo is paired
' with an account-type combo (target with cmbAccountTarget, source with cmbAccountSource). Picking
' the "create" entry opens a dialog for a new debtor account, then syncs the paired type combo and
' selects the new account, or reverts to the last real choice kept in the combo's Tag.
' GetAccountType and SelectAccountType convert between the type combo's items and the account type
' enum, and ValidateAccountCombo uses the same pairing. The file also handles the auto
' payment-basing toggle and rolling back attached-file changes when the form is cancelled, and
' defines the form's small helper types.
Imports GARTARO.Data.CS.AttachedFile
Imports GARTARO.Data.CS.Debtor.Forms
Imports GARTARO.Data.CS.Debtor.Model
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.Validation
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.DataUtils
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
    Partial Class TransactionEditForm
        Inherits Form

        ''' <summary>
        ''' Shared handler for both debtor-account combos. An item with no row that is not IsEmpty
        ''' is the "create" entry, whose ToString gives the create text. Every other selection is
        ''' stored in Tag, so a cancelled or mismatched creation can restore it.
        ''' </summary>
        Private Sub OnAccountComboChanged(sender As Object, e As EventArgs) Handles cmbDebtorAccountTarget.SelectedIndexChanged, cmbDebtorAccountSource.SelectedIndexChanged
            Dim accountCombo = DirectCast(sender, ComboBox)

            ' Nothing selected: leave at once, without revalidating the OK button.
            If accountCombo.SelectedItem Is Nothing Then
                Exit Sub
            End If

            Dim item = DirectCast(accountCombo.SelectedItem, DebtorAccountItem)
            If item.DebtorAccount Is Nothing AndAlso item.IsEmpty = False Then
                Dim debtorAccountForm As FormDebtorAccount
                Dim debtorAccountRow As DeptorAccountDS.DeptorAccountRow
                Dim bridge As New DebtorAccountBridge

                ' This row is never added to the table; it only seeds the account type into the
                ' bank account the dialog edits.
                debtorAccountRow = DirectCast(_debtorAccountData.DeptorAccount.NewRow(), DeptorAccountDS.DeptorAccountRow)
                ' The procedure id passed to the dialog comes from the main menu controller's
                ' state, while the debtor id comes from the manager procedure looked up by
                ' _managerProcId.
                Dim manProcId As Guid = CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState.ManProcId
                Dim manProc As ManagerProcedureDS.ManagerProcedureRow = BO.ManagerProcedureBO.GetByManProcId(_managerProcId).ManagerProcedure(0)
                debtorAccountForm = New FormDebtorAccount(LicenseService.License.license_id, GartaroState.MaxSupportDate, bridge, _debtorAccountData, manProcId, manProc.deptor_id, False)
                ' The seed type comes from the paired type combo and is 0 when that combo has no
                ' selection.
                debtorAccountRow.account_type = GetAccountType(accountCombo)

                debtorAccountForm.DebtorBankAccount = DebtorAccountHelper.GetDebtorBankAccount(debtorAccountRow)
                Dim result = debtorAccountForm.ShowDialog()

                If result = Windows.Forms.DialogResult.OK Then
                    ' The new row is found by comparing its id as text with the id the dialog
                    ' reports; no match yields Nothing.
                    Dim createdRow = _debtorAccountData.DeptorAccount.FirstOrDefault(Function(row) row.deptor_account_id.ToString() = debtorAccountForm.DebtorBankAccount.DebtorBankAccountId)
                    debtorAccountRow = createdRow
                End If

                ' No row back, or a row without a usable id, restores the previous real selection
                ' from Tag.
                If debtorAccountRow Is Nothing OrElse debtorAccountRow.Isdeptor_account_idNull() OrElse debtorAccountRow.deptor_account_id = Guid.Empty Then
                    accountCombo.SelectedItem = accountCombo.Tag
                Else
                    If sender Is cmbDebtorAccountSource Then
                        ' The paired type combo is filled and set to the new account's type only
                        ' when it is empty, so the type check below can match.
                        If cmbAccountSource.SelectedItem Is Nothing Then
                            GALRIRIX.GARTARO.DataUtils.FillAccountCombo(cmbAccountSource, _managerProcId)
                            SelectAccountType(cmbAccountSource, CType(debtorAccountRow.account_type, DBCommon.AccountTypeEnum))
                        End If
                    End If

                    If sender Is cmbDebtorAccountTarget Then
                        If cmbAccountTarget.SelectedItem Is Nothing Then
                            GALRIRIX.GARTARO.DataUtils.FillAccountCombo(cmbAccountTarget, _managerProcId)
                            SelectAccountType(cmbAccountTarget, CType(debtorAccountRow.account_type, DBCommon.AccountTypeEnum))
                        End If
                    End If

                    ' The combo is refilled and the new account selected only when its type equals
                    ' the paired combo's type. Example: a new Pledge account while the paired
                    ' combo shows a group-1 (Main) item reverts to Tag.
                    If GetAccountType(accountCombo) = debtorAccountRow.account_type Then
                        FillAccountCombo(accountCombo, CType(debtorAccountRow.account_type, DBCommon.AccountTypeEnum), True)

                        Dim items As List(Of DebtorAccountItem)
                        ' The target combo searches _debtorAccountItems and the source combo
                        ' searches _accountItems, the same mapping SelectAccountById uses.
                        If accountCombo Is cmbDebtorAccountTarget Then
                            items = _debtorAccountItems
                        Else
                            items = _accountItems
                        End If
                        Dim foundItem = (From d As DebtorAccountItem In items
                                         Where d.DebtorAccount IsNot Nothing AndAlso d.DebtorAccount.deptor_account_id = debtorAccountRow.deptor_account_id).FirstOrDefault

                        If foundItem IsNot Nothing Then
                            accountCombo.SelectedItem = foundItem
                        End If
                    Else
                        accountCombo.SelectedItem = accountCombo.Tag
                    End If
                End If
            Else
                ' A real account or the blank item becomes the fallback for a later cancelled
                ' creation.
                accountCombo.Tag = item
            End If

            ' Reached on every path except an empty selection, so the OK button follows each
            ' change.
            btnOk.Enabled = ValidateTransaction()
        End Sub

        ''' <summary>
        ''' Reads the type from the selected item's Group in the paired combo. Group 1 gives Main, 3
        ''' gives Pledge and 4 gives Deposit. Any other group, such as 2, or no selection gives 0.
        ''' </summary>
        Private Function GetAccountType(debtorCombo As ComboBox) As DBCommon.AccountTypeEnum
            Dim accountType As DBCommon.AccountTypeEnum
            Dim accountCombo As ComboBox
            If debtorCombo Is cmbDebtorAccountTarget Then
                accountCombo = cmbAccountTarget
            Else
                accountCombo = cmbAccountSource
            End If
            If accountCombo.SelectedItem Is Nothing Then
                accountType = 0
            Else
                Dim categoryType As DBCommon.AccountTypeEnum = 0
                Dim group As String = CStr(DirectCast(accountCombo.SelectedItem, NameIdComboItem).Group)

                Select Case group
                    Case 1
                        categoryType = DBCommon.AccountTypeEnum.Main
                    Case 3
                        categoryType = DBCommon.AccountTypeEnum.Pledge
                    Case 4
                        categoryType = DBCommon.AccountTypeEnum.Deposit
                End Select

                accountType = categoryType
            End If

            Return accountType
        End Function

        ''' <summary>
        ''' Only the blank item can fail, and only while the paired type combo shows one of the
        ''' three names that SelectAccountType pairs with Main, Deposit and Pledge. A real account
        ''' or no selection is always valid. The combo is marked valid or in error on the context to
        ''' match the result.
        ''' </summary>
        Private Function ValidateAccountCombo(context As ValidationContext, debtorCombo As ComboBox) As Boolean
            Dim item As DebtorAccountItem = DirectCast(debtorCombo.SelectedItem, DebtorAccountItem)

            Dim isValid As Boolean = True

            If item IsNot Nothing AndAlso item.IsEmpty Then
                Dim accountCombo As New ComboBox

                If debtorCombo Is cmbDebtorAccountTarget Then
                    accountCombo = cmbAccountTarget
                Else
                    accountCombo = cmbAccountSource
                End If

                ' With nothing selected in the type combo, the blank item stays valid.
                If accountCombo.SelectedIndex <> -1 Then
                    Dim accountName = DirectCast(accountCombo.Items(accountCombo.SelectedIndex), NameIdComboItem).Name
                    isValid = accountName <> "Основной" AndAlso accountName <> "Задатки" AndAlso accountName <> "Залоговый"
                End If

                If isValid Then
                    context.MarkValid(debtorCombo)
                Else
                    context.MarkError(debtorCombo, "Значение не может быть пустым")
                End If
            Else
                context.MarkValid(debtorCombo)
            End If

            Return isValid
        End Function

        ''' <summary>
        ''' Selects the item whose row has the given id. Setting SelectedItem raises
        ''' OnAccountComboChanged, which stores the real item in Tag. If no item matches, the
        ''' current selection is kept.
        ''' </summary>
        Private Sub SelectAccountById(debtorCombo As ComboBox, id As Guid)
            Dim accountId As Guid

            accountId = id

            Dim items As List(Of DebtorAccountItem)

            If debtorCombo Is cmbDebtorAccountTarget Then
                items = _debtorAccountItems
            Else
                items = _accountItems
            End If

            Dim foundItem As DebtorAccountItem = (From d As DebtorAccountItem In items
                                                  Where d.DebtorAccount IsNot Nothing AndAlso d.DebtorAccount.deptor_account_id = accountId).FirstOrDefault

            If foundItem IsNot Nothing Then
                debtorCombo.SelectedItem = foundItem
            End If
        End Sub

        ''' <summary>
        ''' Selects the first item whose name is the literal paired with the given type and stops
        ''' there. Any other type, such as 0, or no matching name leaves the selection unchanged.
        ''' </summary>
        Private Sub SelectAccountType(accountCombo As ComboBox, accountType As DBCommon.AccountTypeEnum)
            Dim i As Integer
            For i = 0 To accountCombo.Items.Count - 1
                Dim comboItem As NameIdComboItem
                comboItem = DirectCast(accountCombo.Items(i), NameIdComboItem)

                If comboItem.Name.Equals("Основной") AndAlso accountType = DBCommon.AccountTypeEnum.Main Then
                    accountCombo.SelectedIndex = i
                    Exit Sub
                End If
                If comboItem.Name.Equals("Задатки") AndAlso accountType = DBCommon.AccountTypeEnum.Deposit Then
                    accountCombo.SelectedIndex = i
                    Exit Sub
                End If
                If comboItem.Name.Equals("Залоговый") AndAlso accountType = DBCommon.AccountTypeEnum.Pledge Then
                    accountCombo.SelectedIndex = i
                    Exit Sub
                End If
            Next
        End Sub

        ''' <summary>
        ''' Checking locks the box to the default text. Unchecking restores the user's last own
        ''' text. Example: typed "No 15", check stores it in _docNumHint and shows the default,
        ''' uncheck shows "No 15" again.
        ''' </summary>
        Private Sub OnAutoBasingChanged(sender As Object, e As EventArgs) Handles cbAutoBasing.CheckedChanged
            If cbAutoBasing.Checked Then
                tbPaymentBasing.ReadOnly = True

                ' When the box already shows the default, the stored hint is left as it was, so it
                ' is not overwritten with the default.
                If tbPaymentBasing.Text <> DefaultPaymentBasing Then
                    _docNumHint = tbPaymentBasing.Text
                End If

                tbPaymentBasing.Text = DefaultPaymentBasing
            Else
                tbPaymentBasing.ReadOnly = False
                tbPaymentBasing.Text = _docNumHint
            End If

            tbPaymentBasing.Focus()
        End Sub

        ''' <summary>
        ''' Only a Cancel close with unsaved attached-file changes asks for confirmation; OK closes
        ''' and other results pass through untouched.
        ''' </summary>
        Private Sub OnFormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
            If Me.DialogResult <> Windows.Forms.DialogResult.OK Then
                If DialogResult = Windows.Forms.DialogResult.Cancel AndAlso _attachedFiles.HaveChanges Then
                    'При закрытии формы (закрытии окна) изменения на вкладке "Приложенные файлы" откатываются.
                    'При этом, в случае, когда пользователь нажимает кнопку закрыть форму, выскакивает окно подтверждения типа:
                    ' "Изменения на вкладке "Приложенные файлы" будут утеряны, продолжить?". Если пользователь подтверждает - изменения не сохраняются.
                    'Если пользователь отвечает отрицательно - форма не закрывается.
                    If Alert.YesNo(Me, "Изменения на вкладке ""Приложенные файлы"" будут утеряны, продолжить?") = True Then
                        ' CancelChanges returns the names of files it could not remove; an empty
                        ' list closes the form at once.
                        Dim failedFiles As List(Of String) = _attachedFiles.CancelChanges()

                        If failedFiles.Count > 0 Then
                            Dim message As New Text.StringBuilder()

                            ' Each failed name goes on its own line after a dash, so the prompt
                            ' lists them one per line.
                            For Each fileName In failedFiles
                                'NBSP
                                message.AppendFormat("{0}-{1}{2}", vbCrLf, ChrW(&HA0), fileName)
                            Next

                            Dim keep = Alert.YesNo(Me, $"Не удалось удалить файл с именем: {message.ToString()}{vbCrLf}Возможно файл открыт или используется в другом приложении.{vbCrLf}{vbCrLf}Оставить и закрыть окно?")
                            ' Answering no rebinds the file names to reflect the partial rollback
                            ' and keeps the form open.
                            If keep = False Then
                                BindAttachedFileNames()
                                e.Cancel = True
                            End If
                        End If
                    Else
                        ' Declining the first prompt keeps the form open with the changes intact.
                        e.Cancel = True
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Passes the queue combo's change on to UpdateClaimQueueLabel with the same combo and
        ''' event arguments.
        ''' </summary>
        Private Sub ForwardAccountComboChanged(sender As Object, e As EventArgs) Handles cmbCurClaimsQueue.SelectedIndexChanged
            UpdateClaimQueueLabel(CType(sender, ComboBox), e)
        End Sub

        ''' <summary>
        ''' A claim with a null transaction id never matches.
        ''' </summary>
        Private Function MatchesTransaction(claim As CreditorRegistryDS.CreditorClaimRow) As Boolean
            Return Not claim.Istransaction_idNull() AndAlso claim.transaction_id = TransactionRow.transaction_id
        End Function

        ''' <summary>
        ''' Compares the outcome with the bound row's transaction id, whereas the two checks below
        ''' compare with TransactionId.
        ''' </summary>
        Private Function MatchesTransactionOutcome(history As CreditorRegistryDS.CreditorClaimHistoryRow) As Boolean
            Return Not history.Isoutcome_idNull() AndAlso history.outcome_id = TransactionRow.transaction_id
        End Function

        Private Sub ResetClaimsQueueSelection()
            ' Puts the caret at the start of the combo's text with nothing highlighted; the
            ' selected item stays the same.
            cmbCurClaimsQueue.Select(0, 0)
        End Sub

        Private Function HasSelectedOutcome(history As CreditorRegistryDS.CreditorClaimHistoryRow) As Boolean
            Return Not history.Isoutcome_idNull() AndAlso history.outcome_id = TransactionId
        End Function

        Private Function IsSelectedOutcome(history As CreditorRegistryDS.CreditorClaimHistoryRow) As Boolean
            Return Not history.Isoutcome_idNull() AndAlso history.outcome_id = TransactionId
        End Function

        ''' <summary>
        ''' Byte-based, with All as 0 so it can stand for no specific column.
        ''' </summary>
        Private Enum TransactionSortColumn As Byte
            All = 0
            TransactionPaymentDate = 1
            TransactionAmount = 2
            TransactionCategory = 3
            AccountType = 4
        End Enum

        ''' <summary>
        ''' Each flag is its own bit (1, 2, 4), so they combine; DontSaveInDB Or ReadOnlyPaymentDate
        ''' is 5.
        ''' </summary>
        <Flags()>
        Public Enum DebtorAccountFormFlags
            None = 0
            DontSaveInDB = 1 << 0
            ReadOnlyAmount = 1 << 1
            ReadOnlyPaymentDate = 1 << 2
        End Enum

        ''' <summary>
        ''' Holds a flag set that is changed bit by bit. Example: starting from 7,
        ''' RemoveFlag(ReadOnlyAmount) leaves 5. Adding a flag already set or removing one not set
        ''' changes nothing. IsEmptySettingFlags is true only at None.
        ''' </summary>
        Public Class SettingFlagsHolder
            Private _settingFlags As DebtorAccountFormFlags

            Public Property FormSettingFlags As DebtorAccountFormFlags
                Get
                    Return Me._settingFlags
                End Get
                Set(ByVal value As DebtorAccountFormFlags)
                    Me._settingFlags = value
                End Set
            End Property

            Public ReadOnly Property IsEmptySettingFlags As Boolean
                Get
                    Return FormSettingFlags = DebtorAccountFormFlags.None
                End Get
            End Property

            Public Sub AddFlag(flag As DebtorAccountFormFlags)
                FormSettingFlags = FormSettingFlags Or flag
            End Sub

            Public Sub RemoveFlag(flag As DebtorAccountFormFlags)
                FormSettingFlags = FormSettingFlags And (Not flag)
            End Sub
        End Class

        ''' <summary>
        ''' Combo entry with three states: a row (a real account), no row with IsEmpty (the blank
        ''' entry), or no row without IsEmpty (the create entry).
        ''' </summary>
        Private Class DebtorAccountItem
            Public Property IsEmpty As Boolean
            Public Property DebtorAccount As DeptorAccountDS.DeptorAccountRow

            Public Sub New(account As DeptorAccountDS.DeptorAccountRow, Optional empty As Boolean = False)
                Me.DebtorAccount = account
                Me.IsEmpty = empty
                ' A missing bank name is filled from the account's contact. The write goes into
                ' the data row itself, so the row changes as it would for any edit.
                If DebtorAccount IsNot Nothing AndAlso String.IsNullOrEmpty(DebtorAccount.bank_fullname) Then
                    Dim contact As ContactDS.ContactRow = BO.ContactBO.GetById(DebtorAccount.account_contact_id, Nothing).Contact(0)
                    DebtorAccount.bank_fullname = contact.ContactFullName
                End If
            End Sub

            ''' <summary>
            ''' A closed account shows the closed suffix even when it is also blocked; the blocked
            ''' suffix appears only for open accounts.
            ''' </summary>
            Public Overrides Function ToString() As String
                Dim result As String

                If DebtorAccount Is Nothing Then
                    If IsEmpty Then
                        result = String.Format("")
                    Else
                        result = String.Format("Создать...")
                    End If
                Else
                    Dim format As String = String.Empty
                    If DebtorAccount.is_close Then
                        format = "{0} - {1} (счёт закрыт)"
                    ElseIf DebtorAccount.is_blocked Then
                        format = "{0} - {1} (счёт заблокирован)"
                    Else
                        format = "{0} - {1}"
                    End If

                    result = String.Format(format, DebtorAccount.bank_fullname, DebtorAccount.account)
                End If

                Return result
            End Function
        End Class
    End Class
End Namespace
