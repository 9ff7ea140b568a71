' Copies the edit controls into typed account transaction rows and, when the transaction is linked
' to a current creditor claim, checks and carries the edit over to that claim and its payment
' history. FillTransactionRows writes the edited row, and for a BothMinority transfer a paired
' second row. ClaimChanged compares the row's stored values with the controls, so it only detects
' changes if it runs before FillTransactionRows overwrites them; it records what differs in the
' form fields _isConfirmedChecked, _amountChanged, _categoryChanged and _claimStatusChanged.
' ValidateClaimChanges reads those flags, may reset _categoryChanged, and returns its decisions
' through ByRef arguments. ApplyClaimChanges takes those decisions as parameters and writes the
' claim, its history and the change log.
Imports System.Globalization
Imports System.Text
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Common.Validation
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.DataUtils

Namespace CreditorClaims

    Partial Public Class TransactionEditForm
        Inherits Form

#Region "Fields Custom"

#End Region

#Region "Custom Methods"

        ''' <summary>
        ''' Fills ARow from the controls according to _accountingType. For Majority and Minority
        ''' only ARow gets the amount and account. For BothMinority the second table row is also
        ''' filled, as the opposite leg of a transfer. Fields shared by all types are written after
        ''' the Select, and when changedTransaction is set they are mirrored onto it.
        ''' transactionType is only reassigned in the Minority branch, when a new current claim id
        ''' is generated.
        ''' </summary>
        Private Sub FillTransactionRows(ByRef ARow As AccountDS.AccountTransactionRow, ByRef changedTransaction As AccountDS.AccountTransactionRow, ByRef transactionType As Guid)

            Dim transactionTable = _accountData.AccountTransaction

            Select Case _accountingType
                Case DBCommon.AccountingTypeEnum.Majority
                    DBCommon.SetDbValue(ARow, "account_id", Util.FormatGuid(DirectCast(cmbAccountTarget.SelectedItem, NameIdComboItem).ID), DBCommon.DBTypeEnum.Key)
                    ' The amount is parsed with NumberStyles.Currency in the current culture and
                    ' turned back into text for SetDbValue, so a currency symbol or group
                    ' separators in tbAmount are accepted. Text that does not parse throws
                    ' FormatException.
                    DBCommon.SetDbValue(ARow, "amount", Double.Parse(tbAmount.Text, NumberStyles.Currency).ToString, DBCommon.DBTypeEnum.DoublePrecision)
                    DBCommon.SetDbValue(ARow, "subcategory", tbSubcategory.Text, DBCommon.DBTypeEnum.Nvarchar)
                    DBCommon.SetDbValue(ARow, "is_outcome_on_procedure", cbOutcomeOnProcedure.Checked, DBCommon.DBTypeEnum.Bit)
                    DBCommon.SetDbValue(ARow, "income_is_confirmed", cbIsConfirmed.Checked, DBCommon.DBTypeEnum.Bit)
                Case DBCommon.AccountingTypeEnum.Minority
                    DBCommon.SetDbValue(ARow, "account_id", Util.FormatGuid(DirectCast(cmbAccountTarget.SelectedItem, NameIdComboItem).ID), DBCommon.DBTypeEnum.Key)
                    ' Minority rows store the amount as negative by putting "-" before the
                    ' formatted number, so text "250" is stored as -250.
                    DBCommon.SetDbValue(ARow, "amount", "-" + Double.Parse(tbAmount.Text.Trim, NumberStyles.Currency).ToString, DBCommon.DBTypeEnum.DoublePrecision)
                    DBCommon.SetDbValue(ARow, "subcategory", listDebit.ComboBox.Text, DBCommon.DBTypeEnum.Nvarchar)
                    DBCommon.SetDbValue(ARow, "outcome_is_confirmed", cbIsConfirmed.Checked, DBCommon.DBTypeEnum.Bit)
                    ' A claim id is generated only when the queue combo is enabled, its item is
                    ' not "не добавлять", and the transaction is not already tied to a claim. The
                    ' new Guid goes into cur_claim_id and is also handed back to the caller
                    ' through transactionType.
                    If cmbCurClaimsQueue.Enabled AndAlso Not cmbCurClaimsQueue.SelectedItem.Equals("не добавлять") Then
                        If Not IsCurClaimLinked AndAlso CurClaimId.Equals(Guid.Empty) Then
                            transactionType = Guid.NewGuid
                            DBCommon.SetDbValue(ARow, "cur_claim_id", transactionType.ToString, DBCommon.DBTypeEnum.Key)
                        End If
                    End If
                    DBCommon.SetDbValue(ARow, "is_outcome_on_procedure", cbOutcomeOnProcedure.Checked, DBCommon.DBTypeEnum.Bit)
                Case DBCommon.AccountingTypeEnum.BothMinority
                    ' For a transfer, the paired leg is always the row at index 1 of the
                    ' transaction table, whatever changedTransaction held on entry. After this
                    ' line it is never Nothing, so the mirroring block further down always runs
                    ' for BothMinority.
                    changedTransaction = _accountData.AccountTransaction(1)
                    Dim debtorAccountSource = DirectCast(cmbDebtorAccountSource.SelectedItem, DebtorAccountItem)
                    Dim debtorAccountTarget = DirectCast(cmbDebtorAccountTarget.SelectedItem, DebtorAccountItem)

                    ' The sign of ARow's stored amount decides which leg ARow is. If ARow.amount
                    ' is -100 and the text is "100", ARow becomes the outgoing leg with the source
                    ' account and -100, and the paired row becomes the incoming leg with the
                    ' target account and 100. Otherwise the roles are swapped. The debtor account
                    ' of the source combo always goes to the negative leg.
                    If ARow.amount < Decimal.Zero Then
                        DBCommon.SetDbValue(ARow, "account_id", Util.FormatGuid(DirectCast(cmbAccountSource.SelectedItem, NameIdComboItem).ID), DBCommon.DBTypeEnum.Key)
                        DBCommon.SetDbValue(ARow, "amount", "-" + Double.Parse(tbAmount.Text.Trim, NumberStyles.Currency).ToString, DBCommon.DBTypeEnum.DoublePrecision)
                        DBCommon.SetDbValue(changedTransaction, "account_id", Util.FormatGuid(DirectCast(cmbAccountTarget.SelectedItem, NameIdComboItem).ID), DBCommon.DBTypeEnum.Key)
                        DBCommon.SetDbValue(changedTransaction, "amount", tbAmount.Text, DBCommon.DBTypeEnum.DoublePrecision)

                        ' Subcategory is set only on ARow here. The paired row receives it in the
                        ' mirroring block below.
                        DBCommon.SetDbValue(ARow, "subcategory", listDebit.ComboBox.Text, DBCommon.DBTypeEnum.Nvarchar)

                        DBCommon.SetDbValue(ARow, "outcome_is_confirmed", cbIsConfirmed.Checked, DBCommon.DBTypeEnum.Bit)
                        DBCommon.SetDbValue(changedTransaction, "outcome_is_confirmed", cbIsConfirmed.Checked, DBCommon.DBTypeEnum.Bit)

                        DBCommon.SetDbValue(ARow, "is_outcome_on_procedure", cbOutcomeOnProcedure.Checked, DBCommon.DBTypeEnum.Bit)
                        DBCommon.SetDbValue(changedTransaction, "is_outcome_on_procedure", cbOutcomeOnProcedure.Checked, DBCommon.DBTypeEnum.Bit)

                        ' An item with no debtor account clears the column to DBNull, so no empty
                        ' key is written.
                        If debtorAccountSource.DebtorAccount Is Nothing Then
                            ARow.Setdeptor_account_idNull()
                        Else
                            DBCommon.SetDbValue(ARow, "deptor_account_id", Util.FormatGuid(debtorAccountSource.DebtorAccount.deptor_account_id), DBCommon.DBTypeEnum.Key)
                        End If
                        If debtorAccountTarget.DebtorAccount Is Nothing Then
                            changedTransaction.Setdeptor_account_idNull()
                        Else
                            DBCommon.SetDbValue(changedTransaction, "deptor_account_id", Util.FormatGuid(debtorAccountTarget.DebtorAccount.deptor_account_id), DBCommon.DBTypeEnum.Key)
                        End If
                    Else
                        DBCommon.SetDbValue(ARow, "account_id", Util.FormatGuid(DirectCast(cmbAccountTarget.SelectedItem, NameIdComboItem).ID), DBCommon.DBTypeEnum.Key)
                        DBCommon.SetDbValue(ARow, "amount", Double.Parse(tbAmount.Text, NumberStyles.Currency).ToString, DBCommon.DBTypeEnum.DoublePrecision)
                        DBCommon.SetDbValue(changedTransaction, "account_id", Util.FormatGuid(DirectCast(cmbAccountSource.SelectedItem, NameIdComboItem).ID), DBCommon.DBTypeEnum.Key)
                        DBCommon.SetDbValue(changedTransaction, "amount", "-" + tbAmount.Text.Trim, DBCommon.DBTypeEnum.DoublePrecision)

                        DBCommon.SetDbValue(ARow, "outcome_is_confirmed", cbIsConfirmed.Checked, DBCommon.DBTypeEnum.Bit)
                        DBCommon.SetDbValue(changedTransaction, "outcome_is_confirmed", cbIsConfirmed.Checked, DBCommon.DBTypeEnum.Bit)

                        DBCommon.SetDbValue(ARow, "subcategory", listDebit.ComboBox.Text, DBCommon.DBTypeEnum.Nvarchar)

                        DBCommon.SetDbValue(ARow, "is_outcome_on_procedure", cbOutcomeOnProcedure.Checked, DBCommon.DBTypeEnum.Bit)
                        DBCommon.SetDbValue(changedTransaction, "is_outcome_on_procedure", cbOutcomeOnProcedure.Checked, DBCommon.DBTypeEnum.Bit)

                        If debtorAccountSource.DebtorAccount Is Nothing Then
                            changedTransaction.Setdeptor_account_idNull()
                        Else
                            DBCommon.SetDbValue(changedTransaction, "deptor_account_id", Util.FormatGuid(debtorAccountSource.DebtorAccount.deptor_account_id), DBCommon.DBTypeEnum.Key)
                        End If
                        If debtorAccountTarget.DebtorAccount Is Nothing Then
                            ARow.Setdeptor_account_idNull()
                        Else
                            DBCommon.SetDbValue(ARow, "deptor_account_id", Util.FormatGuid(debtorAccountTarget.DebtorAccount.deptor_account_id), DBCommon.DBTypeEnum.Key)
                        End If
                    End If

                    ' Payment basing for the paired row follows the same auto-basing rule that is
                    ' applied to ARow below: null when auto basing is checked, otherwise the typed
                    ' text.
                    If cbAutoBasing.Checked Then
                        changedTransaction.Setpayment_basingNull()
                    Else
                        changedTransaction.payment_basing = tbPaymentBasing.Text
                    End If
            End Select

            ' The fields from here on are written to ARow for every accounting type.
            DBCommon.SetDbValue(ARow, "docnum", tbDocNum.Text, DBCommon.DBTypeEnum.Nvarchar)

            DBCommon.SetDbValue(ARow, "doctype", tbDocType.Text, DBCommon.DBTypeEnum.Nvarchar)

            ' When the transaction date fails validation, today's short date is written back into
            ' the control. The stored value and the displayed value therefore match.
            If Not ValidationContext.DateIsValid(mtbTransactionDate, False) Then
                mtbTransactionDate.Text = DateTime.Now.ToShortDateString()
            End If

            DBCommon.SetDbValue(ARow, "transaction_date", mtbTransactionDate.Text, DBCommon.DBTypeEnum.Date)

            DBCommon.SetDbValue(ARow, "category", cmbCategory.Text, DBCommon.DBTypeEnum.Nvarchar)

            DBCommon.SetDbValue(ARow, "notes", tbNotes.Text, DBCommon.DBTypeEnum.Nvarchar)

            DBCommon.SetDbValue(ARow, "payment_date", mtbPaymentDate.Text, DBCommon.DBTypeEnum.Date)

            DBCommon.SetDbValue(ARow, "payer", tbPayer.Text, DBCommon.DBTypeEnum.Nvarchar)

            If cbAutoBasing.Checked Then
                ARow.Setpayment_basingNull()
            Else
                ARow.payment_basing = tbPaymentBasing.Text
            End If

            ' Mirrors the shared fields onto the paired row. docnum, doctype and the sale ids are
            ' copied only when ARow has them, because typed getters throw on DBNull. Where ARow's
            ' value is null, the paired row keeps its own value.
            If changedTransaction IsNot Nothing Then
                changedTransaction.transaction_date = ARow.transaction_date
                changedTransaction.payment_date = ARow.payment_date
                changedTransaction.category = ARow.category
                changedTransaction.subcategory = ARow.subcategory
                changedTransaction.notes = ARow.notes
                If Not ARow.IsdocnumNull Then changedTransaction.docnum = ARow.docnum
                If Not ARow.IsdoctypeNull Then changedTransaction.doctype = ARow.doctype

                If Not ARow.Issale_item_idNull Then changedTransaction.sale_item_id = ARow.sale_item_id
                If Not ARow.Issale_debtor_debt_idNull Then changedTransaction.sale_debtor_debt_id = ARow.sale_debtor_debt_id

            End If

            ' For Majority and Minority the debtor account is taken only from the target combo.
            ' BothMinority assigned both legs inside its own branch.
            If _accountingType = DBCommon.AccountingTypeEnum.Majority OrElse _accountingType = DBCommon.AccountingTypeEnum.Minority Then
                Dim debtorAccountTarget = DirectCast(cmbDebtorAccountTarget.SelectedItem, DebtorAccountItem)
                If debtorAccountTarget.DebtorAccount Is Nothing Then
                    ARow.Setdeptor_account_idNull()
                Else
                    DBCommon.SetDbValue(ARow, "deptor_account_id", Util.FormatGuid(debtorAccountTarget.DebtorAccount.deptor_account_id), DBCommon.DBTypeEnum.Key)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Returns True only when the row is linked to a non-empty current claim, the form is not a
        ''' debtor payment, something relevant differs, and the first loaded claim has a _queue from
        ''' 11 to 15. Each detected difference sets its form flag to True. Flags are never cleared
        ''' here, so values from earlier calls persist.
        ''' </summary>
        Private Function ClaimChanged(ARow As AccountDS.AccountTransactionRow, amount As Double) As Boolean
            Dim result As Boolean = False
            ' The early return leaves every flag and the checkbox below untouched.
            If IsDebtorPayment OrElse ARow.Iscur_claim_idNull OrElse ARow.cur_claim_id = Guid.Empty Then
                Return result
            End If

            ' A changed payment date is recorded in _isConfirmedChecked, which
            ' ValidateClaimChanges treats as a date change. A null stored payment date never
            ' counts as a change.
            If Not ARow.Ispayment_dateNull AndAlso Not ARow.payment_date.Equals(CDate(mtbPaymentDate.Text)) Then
                result = True
                _isConfirmedChecked = True
            End If
            ' This is an exact Double comparison against the parsed text. With an amount of 100,
            ' the text "100,00" in a comma-decimal culture counts as unchanged.
            If Not amount = CDbl(tbAmount.Text) Then
                result = True
                _amountChanged = True
            End If
            If Not ARow.category.Equals(cmbCategory.Text) Then
                result = True
                _categoryChanged = True
            End If

            ' The stored account is loaded by ARow.account_id. AndAlso binds tighter than OrElse,
            ' so the test reads: own-funds mode with account_group 1, or main-source mode with
            ' account_group 0. Either case marks the claim status as changing.
            If IsOwnFundsSource OrElse IsMainSource Then
                Dim currentAccount = BO.AccountBO.GetByIdWithoutOpenTransaction(ARow.account_id).Account(0)

                If Not currentAccount.Isaccount_groupNull AndAlso (IsOwnFundsSource AndAlso currentAccount.account_group = 1 OrElse
                    IsMainSource AndAlso currentAccount.account_group = 0) Then
                    result = True
                    _claimStatusChanged = True
                End If
            End If

            ' The queue range gate runs last and only overrides the result. If there is no claim
            ' row, or its _queue is 10 or 16, the method returns False, but the flags set above
            ' stay True.
            Dim row = _creditorRegistryData.CreditorClaim.FirstOrDefault()

            If row Is Nothing OrElse row._queue < 11 OrElse row._queue > 15 Then
                result = False
            End If

            ' Because the early return already handled IsDebtorPayment, this line checks the
            ' checkbox whenever it is reached, as long as the property does not change in between.
            cbOpenFormDialogCreateClaimCur.Checked = Not IsDebtorPayment

            Return result
        End Function

        ''' <summary>
        ''' Returns False, after an alert, when the edit would break the claim's date or amount
        ''' rules. Otherwise it returns True, possibly after showing a summary of the claim changes.
        ''' Each ByRef output is assigned only on some paths and otherwise keeps the caller's value:
        ''' canUpdateCurrentClaimReadByTransaction only for a repayment category change,
        ''' deletePayment and addPayment only when the status changes.
        ''' </summary>
        Private Function ValidateClaimChanges(ARow As AccountDS.AccountTransactionRow, ByRef canUpdateCurrentClaimReadByTransaction As Boolean, ByRef isRepayment As Boolean,
                                              ByRef deletePayment As Boolean, ByRef addPayment As Boolean) As Boolean
            Dim sbLog As New StringBuilder()
            ' First throws on an empty claim table. ClaimChanged returns True only when a claim
            ' row exists.
            Dim curClmRow = _creditorRegistryData.CreditorClaim.First
            ' Deleted rows are filtered out before the match, because reading fields of a deleted
            ' DataRow throws. The match is the first history row whose outcome_id is this
            ' transaction.
            Dim payment = _creditorRegistryData.CreditorClaimHistory.
                                              Where(Function(row) row.RowState <> DataRowState.Deleted).
                                              FirstOrDefault(Function(pay) Not pay.IsNull("outcome_id") AndAlso pay.outcome_id = ARow.transaction_id)
            Dim changeAMount As Decimal = Decimal.Parse(tbAmount.Text.Trim, NumberStyles.Currency)
            Dim sumPaidByPayments As Decimal = ClaimHistoryHelper.GetPaidSum(_creditorRegistryData)
            Dim countPayments As Integer = _creditorRegistryData.CreditorClaimHistory.Where(Function(row) row.RowState <> DataRowState.Deleted).Count()

            ' The edit counts as a repayment only when the claim was not created by this
            ' transaction and a history row points to it. If the claim's transaction_id is T1,
            ' ARow is T2 and a payment has outcome_id T2, it is a repayment. Without such a
            ' payment it is treated as the claim's own origin.
            isRepayment = curClmRow.Istransaction_idNull OrElse Not curClmRow.transaction_id = ARow.transaction_id

            If isRepayment AndAlso payment Is Nothing Then
                isRepayment = False
            End If

            ' The header is added only for date, amount or category changes. A status change alone
            ' writes its own text later.
            If _amountChanged OrElse _isConfirmedChecked OrElse _categoryChanged Then
                sbLog.Append("Внесены изменения в связанное текущее требование:")
            End If

            ' A repayment date may not precede the claim date. An origin transaction with no
            ' payment of its own may not be dated after the earliest repayment. An origin that is
            ' also linked as a payment skips both checks.
            If _isConfirmedChecked Then

                If isRepayment Then
                    If curClmRow.claim_date > CDate(mtbPaymentDate.Text) Then
                        Alert.Info(Me, "Дата платежа не может быть раньше, чем дата возникновения текущего требования.")
                        'Вопрос о том, сохранять ли изменения этом случае, считаем, что нет.
                        Return False
                    End If
                ElseIf payment Is Nothing Then
                    ' With no payments the helper yields no value, and the check is skipped.
                    Dim minDatePaid As Date? = ClaimHistoryHelper.GetMinDatePaid(_creditorRegistryData)
                    If minDatePaid.HasValue Then
                        If minDatePaid < CDate(mtbPaymentDate.Text) Then
                            Alert.Info(Me, "Дата платежа и возникновения требования не может быть позже, чем дата погашения требования.")
                            'Вопрос о том, сохранять ли изменения этом случае, считаем, что нет.
                            Return False
                        End If
                    End If
                End If

                sbLog.AppendLine()
                sbLog.AppendFormat("Дата {0} {1}", IIf(isRepayment, "погашения", "возникновения"), CDate(mtbPaymentDate.Text).ToShortDateString)
            End If


            If _categoryChanged Then
                ' For a repayment of transaction_type 3, the category is not logged.
                ' canUpdateCurrentClaimReadByTransaction becomes True only if the date or the
                ' amount also changed. Clearing _categoryChanged stops ApplyClaimChanges from
                ' writing the category change.
                If isRepayment AndAlso ARow.transaction_type = 3 Then
                    canUpdateCurrentClaimReadByTransaction = _isConfirmedChecked OrElse _amountChanged
                    _categoryChanged = False
                Else
                    sbLog.AppendLine()
                    sbLog.AppendFormat("Назначение ""{0}""", cmbCategory.Text)
                End If
            End If

            If _amountChanged Then
                sbLog.AppendLine()
                sbLog.AppendFormat("Сумма {0}требования {1} руб.", IIf(isRepayment, "погашения ", String.Empty), Util.FormatCurrency(changeAMount))

                If isRepayment Then
                    ' A repayment larger than the whole claim sum is rejected before the remaining
                    ' balance is computed.
                    If curClmRow.claim_sum < changeAMount Then
                        Alert.Info(Me, "Сумма погашения не может быть больше суммы текущего требования. Внесите изменения в требование, после этого измените сумму расхода.")
                        Return False
                    End If

                    ' Here payment is not Nothing, because isRepayment was reset when no payment
                    ' matched. With claim_sum 1000, paid total 700 including this payment's 300,
                    ' and a new amount of 500: 700-300+500 = 900 and the rest is 100, which
                    ' passes. A new amount of 700 gives 1100 and a rest of -100, which is
                    ' rejected.
                    Dim surplusPayments As Decimal = (sumPaidByPayments - payment.sum_paid) + changeAMount
                    Dim surplusClaims As Decimal = curClmRow.claim_sum - surplusPayments
                    If surplusClaims < Decimal.Zero Then
                        Alert.Info(Me, "Сумма погашения требования не может превышать остаток к погашению.")
                        Return False
                    End If

                Else
                    If countPayments = 1 AndAlso Not payment Is Nothing AndAlso curClmRow.transaction_id = payment.outcome_id Then
                        'ок, пропускаем проверку, так как прямая зависимость Имеется только одно погашение, предназначенное для изменяемого расхода.(прверка запрещает менять сумму требования)
                    Else
                        ' The claim amount may not drop below what is already paid. With payments
                        ' of 600, a new amount of 500 is rejected.
                        If sumPaidByPayments > changeAMount Then
                            Alert.Info(Me, "Сумма требования не может быть меньше суммы погашений. Внесите изменения в погашения, после этого измените сумму расхода.")
                            Return False
                        End If
                    End If
                End If
            End If

            ' In own-funds mode, deletePayment is set when this transaction has a payment, and a
            ' repayment returns True at once, so neither the status note nor the summary alert is
            ' shown. In main-source mode, addPayment is set only when the claim has no history
            ' rows at all.
            If _claimStatusChanged Then
                If IsOwnFundsSource Then
                    deletePayment = Not payment Is Nothing
                    If isRepayment Then Return True
                ElseIf IsMainSource Then
                    addPayment = countPayments = 0
                End If

                If deletePayment OrElse addPayment Then
                    If sbLog.Length > 0 Then sbLog.Append(vbCrLf).Append(vbCrLf)
                    sbLog.AppendFormat("У расхода есть связанное текущее требование, его статус изменится на ""{0}""",
                                   IIf(deletePayment, "НЕ погашено", "ПОГАШЕНО"))
                End If
            End If

            ' The summary is suppressed under DontSaveInDB. The rejection alerts above are shown
            ' regardless.
            If Not FormSettings.FormSettingFlags.HasFlag(DebtorAccountFormFlags.DontSaveInDB) AndAlso sbLog.Length > 0 Then
                Alert.Info(Me, sbLog.ToString)
            End If
            Return True
        End Function

        ''' <summary>
        ''' For a repayment, edits the matching history row in place. Otherwise it rewrites the
        ''' claim from the transaction and applies any status change as a payment deletion or
        ''' creation. Amounts are taken as absolute values, because Minority rows hold negative
        ''' amounts.
        ''' </summary>
        Private Sub ApplyClaimChanges(ARegistryRow As AccountDS.AccountTransactionRow, isRepayment As Boolean, deletePayment As Boolean, addPayment As Boolean)

            If isRepayment Then
                Dim payment = _creditorRegistryData.CreditorClaimHistory.
                                                Where(Function(row) row.RowState <> DataRowState.Deleted).
                                                FirstOrDefault(AddressOf HasSelectedOutcome)
                If Not payment Is Nothing Then
                    ' Fields are assigned only when they differ, and the history update is issued
                    ' only when the row ends up Modified.
                    If payment.date_paid <> ARegistryRow.payment_date Then
                        payment.date_paid = ARegistryRow.payment_date
                    End If
                    If payment.sum_paid <> Math.Abs(ARegistryRow.amount) Then
                        ' GetPaidSum runs before sum_paid is overwritten, so it still includes the
                        ' old value. With a total of 700, an old payment of 300 and a new amount
                        ' of 500, sum_rest becomes 900.
                        payment.sum_rest = (ClaimHistoryHelper.GetPaidSum(_creditorRegistryData) - payment.sum_paid) + Math.Abs(ARegistryRow.amount)
                        payment.sum_paid = Math.Abs(ARegistryRow.amount)
                    End If
                    If payment.RowState = DataRowState.Modified Then
                        BO.CreditorClaimHistoryBO.Update(_creditorRegistryData)
                    End If
                    ' A category change on a repayment logs only the category, with Date.MinValue
                    ' and zero as the unchanged date and sum, and updates only the claim's
                    ' commitment.
                    If _categoryChanged Then
                        WriteClaimChangeLog(ARegistryRow.cur_claim_id, False, ARegistryRow.category, Date.MinValue, Decimal.Zero, "")
                        BO.CreditorClaimBO.UpdateCurrentClaimCommitmentByTransaction(ARegistryRow.cur_claim_id, ARegistryRow.category, Nothing)
                    End If
                End If
            Else
                ' The claim's origin is logged and then updated with the transaction's payment
                ' date, absolute amount and category.
                WriteClaimChangeLog(ARegistryRow.cur_claim_id, False, ARegistryRow.category, ARegistryRow.payment_date, Math.Abs(ARegistryRow.amount), "")

                BO.CreditorClaimBO.UpdateCurrentClaimByTransaction(ARegistryRow.cur_claim_id, ARegistryRow.payment_date, CDbl(Math.Abs(ARegistryRow.amount)), ARegistryRow.category, Nothing)

                ' The addPayment branch is the ElseIf of IsOwnFundsSource, so a payment is created
                ' only outside own-funds mode. The contact replacement below runs after either
                ' branch, whenever the status changed.
                If _claimStatusChanged Then
                    If IsOwnFundsSource Then
                        If deletePayment Then
                            'Удаляем выплату, так как счёт учета изменился на учет в погашение требования.
                            BO.CreditorClaimHistoryBO.DeleteByClaimID(ARegistryRow.cur_claim_id, Nothing)
                        End If
                    ElseIf addPayment Then
                        'Добавляем выплату, так как счёт учета изменился на Не учет в погашение требования.
                        Dim paymentRow = BO.CreditorClaimHistoryBO.NewCreditorClaimHistoryRow(_creditorRegistryData)
                        paymentRow.hist_id = Guid.NewGuid
                        paymentRow.claim_id = ARegistryRow.cur_claim_id
                        DBCommon.SetDbValue(paymentRow, "sum_paid", CStr(Math.Abs(ARegistryRow.amount)), DBCommon.DBTypeEnum.DoublePrecision)
                        DBCommon.SetDbValue(paymentRow, "date_paid", CStr(ARegistryRow.payment_date), DBCommon.DBTypeEnum.Date)
                        DBCommon.SetDbValue(paymentRow, "date_in", CStr(ARegistryRow.payment_date), DBCommon.DBTypeEnum.Date)
                        DBCommon.SetDbValue(paymentRow, "outcome_id", ARegistryRow.transaction_id.ToString, DBCommon.DBTypeEnum.Key)
                        ' The line number is taken from the business object for today's date and
                        ' this claim.
                        paymentRow.number_line = BO.CreditorClaimHistoryBO.GetNextNumberLineAndExclude(DateTime.Now.Date, ARegistryRow.cur_claim_id, Nothing)
                        ' The row is added to the table before Create, so the insert operates on
                        ' the dataset that contains it.
                        _creditorRegistryData.CreditorClaimHistory.AddCreditorClaimHistoryRow(paymentRow)
                        BO.CreditorClaimHistoryBO.Create(_creditorRegistryData)
                    End If
                    ReplaceContactInLinkedClaim(ARegistryRow.cur_claim_id)
                End If

            End If
        End Sub

#End Region

    End Class

End Namespace
