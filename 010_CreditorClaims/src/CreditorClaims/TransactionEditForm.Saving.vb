' Keeps an edited account transaction in step with its linked current claim, and saves the form.
' OnInputChanged runs after each edit: it pushes date and amount edits into the in-memory claim
' and claim-history rows through ApplyClaimChanges, re-validates, and refills the dependent
' account combos. OnSaveClicked works in a fixed order. It checks permissions, prepares the rows,
' logs, sends statistics and links debtor debts. It then validates claim changes, fills the rows,
' handles attached files and the contact, creates a claim for the chosen queue, and writes
' _accountData. DialogResult.None keeps the dialog open whenever a step refuses to save.
Imports System.Text
Imports log4net
Imports Interop.Datamart
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.DBCommon
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.Validation
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.DataUtils
Imports GALRIRIX.GARTARO.Analytics
Imports GARTARO.Domain
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS
Imports GARTARO.Data.CS.AttachedFile
Imports GARTARO.Data.CS.DebitorDebt.Forms

Namespace CreditorClaims
Partial Public Class TransactionEditForm
	Inherits System.Windows.Forms.Form

	' идентификатор назначения из табилцы ManagerProcedure
	' Настройки формы

	' идентификатор транзакции

	' Тип учета

	' идентификатор сч/р
	Private _transactionDescription As String

	' Проект
	'привязанный файл

	Private Sub ApplyClaimChanges(Optional changedField As TransactionSortColumn = TransactionSortColumn.All)
		' Runs only when the transaction has a non-null, non-empty cur_claim_id. Rows marked
		' Deleted are filtered out first, because reading the fields of a deleted DataRow throws.
		If TransactionRow IsNot Nothing AndAlso Not TransactionRow.Iscur_claim_idNull() AndAlso TransactionRow.cur_claim_id <> Guid.Empty Then
			Dim claim As CreditorRegistryDS.CreditorClaimRow = _creditorRegistryData.CreditorClaim.Where(Function(c) c.RowState <> DataRowState.Deleted).FirstOrDefault(AddressOf MatchesTransaction)
			Dim history As CreditorRegistryDS.CreditorClaimHistoryRow = _creditorRegistryData.CreditorClaimHistory.Where(Function(h) h.RowState <> DataRowState.Deleted).FirstOrDefault(AddressOf MatchesTransactionOutcome)
			' All syncs date, amount and category. Each other listed value syncs only its own
			' field, and any unlisted value changes nothing.
			Select Case changedField
				Case TransactionSortColumn.All
					SyncPaymentDate(claim, history)
					SyncAmount(claim, history)
					SyncCategory(claim)
				Case TransactionSortColumn.TransactionPaymentDate
					SyncPaymentDate(claim, history)
				Case TransactionSortColumn.TransactionAmount
					SyncAmount(claim, history)
				Case TransactionSortColumn.TransactionCategory
					SyncCategory(claim)
			End Select
		End If
	End Sub

	''' <summary>
	''' Claim and history are handled separately, so either may be Nothing. A field is written only
	''' when the mask text is a valid date that differs from the stored one, which keeps unchanged
	''' rows from being marked Modified.
	''' </summary>
	Private Sub SyncPaymentDate(claim As CreditorRegistryDS.CreditorClaimRow, history As CreditorRegistryDS.CreditorClaimHistoryRow)
		Dim isDateValid As Boolean = ValidationContext.DateIsValid(mtbPaymentDate, False)
		If claim IsNot Nothing Then
			If isDateValid AndAlso claim.claim_date <> CDate(mtbPaymentDate.Text) Then
				claim.claim_date = CDate(mtbPaymentDate.Text)
			End If
		End If
		If history IsNot Nothing Then
			If isDateValid AndAlso history.date_paid <> CDate(mtbPaymentDate.Text) Then
				history.date_paid = CDate(mtbPaymentDate.Text)
			End If
		End If
	End Sub

	''' <summary>
	''' A zero amount is never copied. The comparison is done in Double, but the value is stored as
	''' Decimal. Example: claim_sum 1500 with text "1200" gives claim_sum = 1200; text "0" leaves
	''' both rows unchanged.
	''' </summary>
	Private Sub SyncAmount(claim As CreditorRegistryDS.CreditorClaimRow, history As CreditorRegistryDS.CreditorClaimHistoryRow)
		Dim isAmountValid As Boolean = ValidationContext.CurrencyIsValid(tbAmount)
		If claim IsNot Nothing Then
			If isAmountValid AndAlso CDbl(tbAmount.Text) <> 0 AndAlso CDbl(claim.claim_sum) <> CDbl(tbAmount.Text) Then
				claim.claim_sum = CDec(tbAmount.Text)
			End If
		End If
		If history IsNot Nothing Then
			If isAmountValid AndAlso CDbl(tbAmount.Text) <> 0 AndAlso CDbl(history.sum_paid) <> CDbl(tbAmount.Text) Then
				history.sum_paid = CDec(tbAmount.Text)
			End If
		End If
	End Sub

	''' <summary>
	''' Copies the combo text as it stands, including an empty text, whenever it differs from
	''' commitment.
	''' </summary>
	Private Sub SyncCategory(claim As CreditorRegistryDS.CreditorClaimRow)
		If claim IsNot Nothing AndAlso claim.commitment <> cmbCategory.Text Then
			claim.commitment = cmbCategory.Text
		End If
	End Sub

	''' <summary>
	''' One handler serves all listed inputs. The claim is synced before ValidateTransaction, so the
	''' OK button reflects the latest state.
	''' </summary>
	Private Sub OnInputChanged(sender As Object, e As EventArgs) Handles tbAmount.TextChanged, cmbAccountTarget.SelectedIndexChanged, cmbAccountSource.SelectedIndexChanged, tbPayer.TextChanged, cmbCurClaimsQueue.SelectedValueChanged, mtbPaymentDate.TextChanged, mtbTransactionDate.TextChanged
		If sender Is mtbPaymentDate Then
			ApplyClaimChanges(TransactionSortColumn.TransactionPaymentDate)
		End If
		If sender Is tbAmount Then
			ApplyClaimChanges(TransactionSortColumn.TransactionAmount)
		End If
		btnOk.Enabled = ValidateTransaction()
		' Only for new or copied transactions is the transaction date mirrored into the payment
		' date. Setting mtbPaymentDate.Text raises its TextChanged when the text changes, so this
		' handler re-enters with mtbPaymentDate as sender and syncs the claim date.
		If TransactionId.Equals(Guid.Empty) OrElse IsCopy Then
			If sender Is mtbTransactionDate AndAlso Not mtbPaymentDate.ReadOnly Then
				mtbPaymentDate.Text = mtbTransactionDate.Text
			End If
		End If
		If _accountingType = DBCommon.AccountingTypeEnum.Income OrElse _accountingType = DBCommon.AccountingTypeEnum.Expense Then
			' For income and expense, the debtor target combo is refilled only on a user-driven
			' choice (focused, non-empty selection), so programmatic selection changes do not
			' trigger a refill.
			If sender Is cmbAccountTarget AndAlso cmbAccountTarget.Focused AndAlso cmbAccountTarget.SelectedIndex <> -1 Then
				FillAccountCombo(cmbDebtorAccountTarget, GetAccountType(cmbDebtorAccountTarget), True)
			End If
		End If
		' For transfers, each side refills its own debtor combo on any selection change, focused
		' or not.
		If _accountingType = DBCommon.AccountingTypeEnum.Transfer Then
			If sender Is cmbAccountTarget Then
				FillAccountCombo(cmbDebtorAccountTarget, GetAccountType(cmbDebtorAccountTarget), True)
			End If
			If sender Is cmbAccountSource Then
				FillAccountCombo(cmbDebtorAccountSource, GetAccountType(cmbDebtorAccountSource), True)
			End If
		End If
		' The extra-transaction button follows the OK button's enabled state.
		If IsMoreTransactionsEnabled Then
			btnMoreAccountTransaction.Enabled = btnOk.Enabled
		End If
	End Sub

	Private Sub UpdateClaimQueueLabel(sender As ComboBox, e As EventArgs)
		' BeginInvoke defers ResetClaimsQueueSelection until this event has finished, so the reset
		' does not run inside the current selection change.
		Me.BeginInvoke(New Action(AddressOf ResetClaimsQueueSelection))
		Dim selectedQueue As String = cmbCurClaimsQueue.Items(sender.SelectedIndex).ToString()
		' The two placeholder entries disable the claim-dialog checkbox and hide the full-name
		' label. Queues 1 to 4 choose the physical or non-physical full name by IsPhysical, and
		' queue 5 exists only in the non-physical list. An unmatched text leaves the controls
		' untouched.
		If selectedQueue = "не добавлять" Then
			cbOpenFormDialogCreateClaimCur.Enabled = False
			lblFullNameClaimQuque.Visible = False
		ElseIf selectedQueue = "выбрать очередь" Then
			cbOpenFormDialogCreateClaimCur.Enabled = False
			lblFullNameClaimQuque.Visible = False
		ElseIf selectedQueue = NonPhysicalQueue1 OrElse selectedQueue = PhysicalQueue1 Then
			cbOpenFormDialogCreateClaimCur.Enabled = True
			If IsPhysical Then
				lblFullNameClaimQuque.Text = PhysicalQueue11Name
			Else
				lblFullNameClaimQuque.Text = NonPhysicalQueue11Name
			End If
			lblFullNameClaimQuque.Visible = True
		ElseIf selectedQueue = NonPhysicalQueue2 OrElse selectedQueue = PhysicalQueue2 Then
			cbOpenFormDialogCreateClaimCur.Enabled = True
			If IsPhysical Then
				lblFullNameClaimQuque.Text = PhysicalQueue12Name
			Else
				lblFullNameClaimQuque.Text = NonPhysicalQueue12Name
			End If
			lblFullNameClaimQuque.Visible = True
		ElseIf selectedQueue = NonPhysicalQueue3 OrElse selectedQueue = PhysicalQueue3 Then
			cbOpenFormDialogCreateClaimCur.Enabled = True
			If IsPhysical Then
				lblFullNameClaimQuque.Text = PhysicalQueue13Name
			Else
				lblFullNameClaimQuque.Text = NonPhysicalQueue13Name
			End If
			lblFullNameClaimQuque.Visible = True
		ElseIf selectedQueue = NonPhysicalQueue4 OrElse selectedQueue = PhysicalQueue4 Then
			cbOpenFormDialogCreateClaimCur.Enabled = True
			If IsPhysical Then
				lblFullNameClaimQuque.Text = PhysicalQueue14Name
			Else
				lblFullNameClaimQuque.Text = Queue4FullName
			End If
			lblFullNameClaimQuque.Visible = True
		ElseIf selectedQueue = NonPhysicalQueue5 Then
			cbOpenFormDialogCreateClaimCur.Enabled = True
			lblFullNameClaimQuque.Text = NonPhysicalQueue15Name
			lblFullNameClaimQuque.Visible = True
		End If
	End Sub

	Private Sub OnSaveClicked(sender As Object, e As EventArgs) Handles btnOk.Click
		Dim queueNumber As Integer
		Try
			' In enterprise mode, a missing permission or an exception during the check both close
			' the dialog with Cancel before anything is changed.
			If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(GartaroState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create) Then
				Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
				DialogResult = DialogResult.Cancel
				Return
			End If
		Catch ex As Exception
			_log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
			DialogResult = DialogResult.Cancel
			Return
		End Try

		' The wait cursor is restored in the Finally block on every path, early returns included.
		Me.Cursor = Cursors.WaitCursor
		Try
			Dim mainRow As AccountDS.AccountTransactionRow = Nothing
			Dim pairedRow As AccountDS.AccountTransactionRow = Nothing
			' A copy builds fresh rows through CreateTransactionRows and may get a paired row. An
			' edit works on the first row already in _accountData, with no paired row.
			If IsCopy Then
				CreateTransactionRows(mainRow, pairedRow)
			Else
				mainRow = _accountData.AccountTransaction(0)
				pairedRow = Nothing
			End If
			If Settings.Instance.ASaveLog Then
				' With logging on, an existing account not linked to a current claim gets a change
				' description from DescribeChanges; otherwise the full description is built.
				If Not _accountId.Equals(Guid.Empty) AndAlso Not IsCurClaimLinked Then
					_transactionDescription = DescribeChanges(mainRow)
				Else
					BuildTransactionDescription()
				End If
			End If

			Dim controller As MainMenuController = CType(GARTAROBaseController.Instance, MainMenuController)
			If IsDebtorPayment Then
				If _accountingType = DBCommon.AccountingTypeEnum.Income Then
					' Income with no preset debtor debt. If the payer name matches debtor debts
					' and the user agrees, a single match is linked directly and several matches
					' go through a picker. The repaid sum grows by the amount, or is set to it
					' when null: 500 repaid plus 200 gives 700.
					If Not DebtorDebtId.HasValue OrElse DebtorDebtId.HasValue AndAlso DebtorDebtId.Equals(Guid.Empty) Then
						controller.SendDatamartStatistic(DMStatisticSections.AccountingIncomeDebtorDebt)
						If tbPayer.Text <> String.Empty Then
							Dim debts As DeptorsDebtDS = DeptorDebtsBO.GetByDeptorDebtName(tbPayer.Text, _managerProcId)
							If debts.DeptorsDebt.Count > 0 AndAlso Alert.YesNo(Me, "Плательщик является дебитором. Создать запись о погашении дебиторской задолженности?") Then
								If debts.DeptorsDebt.Count = 1 Then
									mainRow.debtor_debt_id = debts.DeptorsDebt(0).ID
									If Not debts.DeptorsDebt(0).Issum_repaid_debtorNull() Then
										debts.DeptorsDebt(0).sum_repaid_debtor += CDbl(tbAmount.Text)
									Else
										debts.DeptorsDebt(0).sum_repaid_debtor = CDbl(tbAmount.Text)
									End If
									' DebtorDebtUpdated stops the later
									' UpdateDebtorDebtByAccountTransactionRow call from counting
									' the same repayment again.
									DebtorDebtUpdated = True
									DeptorDebtsBO.Update(debts)
								Else
									Dim debtListForm As New FormListDebtorsDebtForIncome(_managerProcId, tbPayer.Text, debts)
									debtListForm.ShowDialog()
									If debtListForm.DialogResult = DialogResult.OK AndAlso debtListForm.SelectedId <> String.Empty Then
										mainRow.debtor_debt_id = New Guid(debtListForm.SelectedId)
										' Finds the debt row whose ID equals the GUID chosen in
										' the picker.
										Dim selectedDebt As DeptorsDebtDS.DeptorsDebtRow = debts.DeptorsDebt.Where(Function(d) d.ID = New Guid(debtListForm.SelectedId)).ToList()(0)
										If Not selectedDebt.Issum_repaid_debtorNull() Then
											selectedDebt.sum_repaid_debtor += CDbl(tbAmount.Text)
										Else
											selectedDebt.sum_repaid_debtor = CDbl(tbAmount.Text)
										End If
										DebtorDebtUpdated = True
										DeptorDebtsBO.Update(debts)
									End If
									' A form shown with ShowDialog is not disposed when it closes,
									' so it is disposed here.
									debtListForm.Dispose()
								End If
							End If
						End If
					End If
				End If
				If _accountingType = DBCommon.AccountingTypeEnum.Expense Then
					If IsManagerProcedure Then
						Dim procedures As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(_managerProcId)
						' For expenses, the first matching branch picks the statistic. For a
						' manager procedure, a statistic is sent only when the procedure type is
						' PropertyRealization.
						If procedures.ManagerProcedure.Count > 0 AndAlso DBCommon.GetProcedureType(procedures.ManagerProcedure(0).procedure_id) = DBCommon.ManagerProcedureType.PropertyRealization Then
							controller.SendDatamartStatistic(DMStatisticSections.AccountingExpenseManagerProcedure)
						End If
					ElseIf IsCategoryB Then
						controller.SendDatamartStatistic(DMStatisticSections.AccountingExpenseCategoryB)
					ElseIf IsCategoryC Then
						controller.SendDatamartStatistic(DMStatisticSections.AccountingExpenseCategoryC)
					ElseIf IsCategoryA Then
						controller.SendDatamartStatistic(DMStatisticSections.AccountingExpenseCategoryA)
					Else
						controller.SendDatamartStatistic(DMStatisticSections.AccountingExpenseOther)
					End If
				End If
			End If

			IsDebtorPayment -= (TransactionId = Guid.Empty OrElse IsCopy)
			Dim newClaimId As Guid = Guid.NewGuid()
			' The absolute value is used, so an amount of -250 gives 250 for the claim comparison.
			Dim amount As Double = CDbl(Math.Abs(mainRow.amount))
			' The source combo takes precedence when it is visible and has a selection. Both flags
			' are taken from the selected item's display name.
			If cmbAccountSource.Visible AndAlso cmbAccountSource.SelectedIndex > -1 Then
				IsOwnFundsSource = CType(cmbAccountSource.SelectedItem, NameIdComboItem).Name.Equals("Собственные средства АУ")
				IsMainSource = CType(cmbAccountSource.SelectedItem, NameIdComboItem).Name.Equals("Основной")
			ElseIf cmbAccountTarget.Visible AndAlso cmbAccountTarget.SelectedIndex > -1 Then
				IsOwnFundsSource = CType(cmbAccountTarget.SelectedItem, NameIdComboItem).Name.Equals("Собственные средства АУ")
				IsMainSource = CType(cmbAccountTarget.SelectedItem, NameIdComboItem).Name.Equals("Основной")
			End If
			Dim hasClaimChanges As Boolean = ClaimChanged(mainRow, amount)
			Dim updateDate As Boolean = False
			Dim updateAmount As Boolean = False
			Dim updateCategory As Boolean = False
			' Claim changes are validated before any row is filled. On failure the form stays open
			' and nothing is written.
			If hasClaimChanges AndAlso Not ValidateClaimChanges(mainRow, hasClaimChanges, updateDate, updateAmount, updateCategory) Then
				DialogResult = DialogResult.None
				Return
			End If
			' The same newClaimId is later handed to CreateClaimFromPayment, so the rows and the
			' new claim share one id.
			FillTransactionRows(mainRow, pairedRow, newClaimId)

			If _attachedFiles.HaveChanges Then
				' Files that could not be applied are listed one per line, each indented with a
				' non-breaking space. This is only a notice, and saving continues.
				Dim failedFiles As List(Of String) = _attachedFiles.ApplyChanges()
				If failedFiles.Count > 0 Then
					Dim fileNames As New StringBuilder()
					For Each fileName As String In failedFiles
						fileNames.AppendFormat("{0}-{1}{2}", vbCrLf, ChrW(160), fileName)
					Next
					Alert.Info(Me, String.Format("Не удалось удалить файл с именем: {1}{0}Возможно файл открыт или используется в другом приложении.", vbCrLf, fileNames.ToString()))
				End If
			End If
			If TransactionId = Guid.Empty Then
				' New transactions only. For transaction_type 3, files go to whichever of the two
				' rows has the negative amount: mainRow if its amount is below zero, otherwise
				' pairedRow.
				If mainRow.transaction_type = 3 Then
					_attachedFiles.CopyFilesToNewItem(If(mainRow.amount < 0D, mainRow.transaction_id, pairedRow.transaction_id))
				Else
					_attachedFiles.CopyFilesToNewItem(mainRow.transaction_id)
				End If
			End If
			' has_pinned_file is set on every row in the table, based on whether the list box has
			' any items.
			For Each row As AccountDS.AccountTransactionRow In _accountData.AccountTransaction
				row.has_pinned_file = lbAttachedFiles.Items.Count > 0
			Next

			' A debtor debt passed in from outside overrides any debt linked above.
			If DebtorDebtId.HasValue AndAlso Not DebtorDebtId.Equals(Guid.Empty) Then
				mainRow.debtor_debt_id = DebtorDebtId.Value
			End If
			CurrentAccount = _accountData
			If _accountingType = DBCommon.AccountingTypeEnum.Expense Then
				' The claim-dialog checkbox is stored per user. With no contact chosen, one is
				' looked up by payer name. If none is found, saving is blocked unless the target
				' is own funds or the queue is "не добавлять".
				UserBO.SetOpenCreateFormClaimCur(GartaroState.CurrentUser.Id, cbOpenFormDialogCreateClaimCur.Checked)
				If ContactId = Guid.Empty Then
					Dim contacts As ContactDS = ContactBO.ExistsByName(tbPayer.Text, Nothing)
					If contacts.Contact.Count > 0 Then
						ContactId = contacts.Contact(0).contact_id
					ElseIf Not CType(cmbAccountTarget.SelectedItem, NameIdComboItem).Name.Equals("Собственные средства АУ") AndAlso Not cmbCurClaimsQueue.SelectedItem.Equals("не добавлять") Then
						Alert.Info(Me, "Для сохранения расхода с отражением его в текущих требованиях, необходимо выбрать получателя из списков контрагентов")
						' DialogResult.None keeps the modal form open. Returning here
						' skips AccountTransactionBO.Update.
						DialogResult = DialogResult.None
						Return
					End If
				End If
			End If
			' The change log is written only when MaxDeptors equals 0.
			If Settings.Instance.ASaveLog AndAlso StartupModule.PendingConfig.MaxDeptors = 0 Then
				LogTransactionChange(mainRow)
			End If
			If _accountingType = DBCommon.AccountingTypeEnum.Expense AndAlso Not cmbCurClaimsQueue.Text.Equals("не добавлять") Then
				Dim queueName As String = cmbCurClaimsQueue.Text
				' Maps the queue name to its number, 11 through 15, which is passed as a string. A
				' name that matches no branch leaves queueNumber at its default of 0, so "выбрать
				' очередь" would pass "0".
				If queueName = NonPhysicalQueue1 OrElse queueName = PhysicalQueue1 Then
					queueNumber = 11
				ElseIf queueName = NonPhysicalQueue2 OrElse queueName = PhysicalQueue2 Then
					queueNumber = 12
				ElseIf queueName = NonPhysicalQueue3 OrElse queueName = PhysicalQueue3 Then
					queueNumber = 13
				ElseIf queueName = NonPhysicalQueue4 OrElse queueName = PhysicalQueue4 Then
					queueNumber = 14
				ElseIf queueName = NonPhysicalQueue5 OrElse queueName = NonPhysicalQueue15Name Then
					queueNumber = 15
				End If
				CreateClaimFromPayment(CStr(queueNumber), newClaimId, mainRow.transaction_id)
			End If
			' Claim updates and the final write are both skipped when the form settings carry
			' DontSaveInDB.
			If Not FormSettings.FormSettingFlags.HasFlag(DebtorAccountFormFlags.DontSaveInDB) Then
				If hasClaimChanges Then
					ApplyClaimChanges(mainRow, updateDate, updateAmount, updateCategory)
				End If
			End If
			If cmbCategory.Text = "Выплата прожиточного минимума" Then
				GoogleAnalytics.Instance().SendAction("Прожиточный минимум", "Расход по выплате прожиточного минимума", "Расход по выплате прожиточного минимума")
			End If
			' Applies the debt repayment from the row only if it was not already applied above,
			' the transaction is income, the form is not a copy or debtor payment, and the row has
			' a debtor_debt_id.
			If Not DebtorDebtUpdated AndAlso _accountingType = DBCommon.AccountingTypeEnum.Income AndAlso Not IsCopy AndAlso Not IsDebtorPayment AndAlso Not mainRow.Isdebtor_debt_idNull() Then
				DeptorDebtsBO.UpdateDebtorDebtByAccountTransactionRow(mainRow, DebtRepaymentAmount)
			End If
			If Not FormSettings.FormSettingFlags.HasFlag(DebtorAccountFormFlags.DontSaveInDB) Then
				AccountTransactionBO.Update(_accountData)
			End If
			' Exposes the saved id to the caller once the save has succeeded.
			TransactionId = mainRow.transaction_id
		Catch ex As Exception
			' Any failure shows the error and keeps the form open. Steps finished before the
			' failure, such as debt or file updates, are not undone here.
			Alert.ShowErrorBox(ex)
			DialogResult = DialogResult.None
		Finally
			Me.Cursor = Cursors.Default
		End Try
	End Sub

End Class
End Namespace
