' Shared helpers that link account transactions to creditor claim payments.
' FindMatchingTransaction pairs a payment history row with a live transaction through outcome_id.
' DescribeClaimDifference reports how that transaction differs from the payment, and
' SyncTransactionAmountAndDate then overwrites it. The describe call must come first, because
' after syncing the two rows compare equal. DescribeTransactionDifference compares two transaction
' rows in the same text format. BuildOutcomeTransactions builds a new AccountDS holding a payment
' row for the registry's first claim, plus a paired income row when the claim's source transaction
' sits on the group account and the payer is the manager. EditAccountTransactions runs the edit
' dialog over a dataset.
Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims

    ''' <summary>
    ''' Вспомогательный класс для операций по счету
    ''' </summary>
    ''' <remarks></remarks>
    Public Class AccountTransactionHelper

#Region "Объединение операций"
        ''' <summary>
        ''' Открывает форму редактирования операций по счету
        ''' </summary>
        ''' <param name="procedureId"></param>
        ''' <param name="accounts">Данные счета</param>
        ''' <param name="accountId"></param>
        ''' <param name="owner">Родительское окно</param>
        ''' <param name="claimId"></param>
        ''' <param name="registry">Реестр требований кредиторов</param>
        ''' <param name="settings">Настройки формы</param>
        ''' <returns>Данные счета, если ввод подтвержден</returns>
        ''' <remarks></remarks>
        Public Shared Function EditAccountTransactions( _
            ByVal procedureId As Guid, _
            ByVal accounts As AccountDS, _
            Optional ByVal accountId As Guid = Nothing, _
            Optional ByVal owner As System.Windows.Forms.IWin32Window = Nothing, _
            Optional ByVal claimId As Guid = Nothing, _
            Optional ByVal registry As GALRIRIX.GARTARO.Data.CreditorRegistryDS = Nothing, _
            Optional ByVal settings As TransactionEditForm.SettingFlagsHolder = Nothing) As GALRIRIX.GARTARO.Data.AccountDS

            ' Nothing is returned both when there is nothing to edit and when the dialog is
            ' cancelled, so a caller cannot tell these apart.
            If accounts Is Nothing OrElse Not accounts.AccountTransaction.Any() Then Return Nothing

            Using frmMerge As New TransactionEditForm(procedureId, accounts, accountId, claimId, False, True, registry)
                ' Without settings the form keeps its own default flags.
                If Not settings Is Nothing Then frmMerge.FormSettings = settings
                If frmMerge.ShowDialog(owner) = Windows.Forms.DialogResult.OK Then
                    ' On OK the same dataset object that was passed in is returned, not a new one.
                    Return accounts
                Else
                    Return Nothing
                End If
            End Using
        End Function

        ''' <summary>
        ''' Ищет операцию по счету, соответствующую строке гашения
        ''' </summary>
        ''' <param name="accounts">Данные счета</param>
        ''' <param name="claimHistory">Строка в таблице гашений</param>
        ''' <remarks></remarks>
        Public Shared Function FindMatchingTransaction( _
                accounts As GALRIRIX.GARTARO.Data.AccountDS, _
                claimHistory As GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorClaimHistoryRow) As GALRIRIX.GARTARO.Data.AccountDS.AccountTransactionRow

            ' Deleted rows are filtered first because reading a column of a deleted DataRow
            ' throws. If several rows share the id, the first wins, and Nothing is returned when
            ' none match.
            Dim matchingRow = accounts.AccountTransaction.Where( _
                                            Function(row) row.RowState <> DataRowState.Deleted).FirstOrDefault( _
                                            Function(row) row.transaction_id = claimHistory.outcome_id)

            Return matchingRow
        End Function

        ''' <summary>
        ''' Объединяет данные строки в таблице операций и таблице гашений. 
        ''' В случае какого либо изменения - копирует
        ''' </summary>
        ''' <param name="transaction"></param>
        ''' <param name="claimHistory"></param>
        ''' <remarks></remarks>
        Public Shared Sub SyncTransactionAmountAndDate( _
           transaction As GALRIRIX.GARTARO.Data.AccountDS.AccountTransactionRow, _
           claimHistory As GALRIRIX.GARTARO.Data.CreditorRegistryDS.CreditorClaimHistoryRow)

            ' sum_paid is compared with the absolute amount and written back with the
            ' transaction's original sign. For example, an amount of -500 with sum_paid 300
            ' becomes -300, and 500 becomes 300.
            If Math.Abs(transaction.amount) <> claimHistory.sum_paid Then
                If transaction.amount < 0 Then
                    transaction.amount = -1 * claimHistory.sum_paid
                Else
                    transaction.amount = claimHistory.sum_paid
                End If
            End If

            If transaction.payment_date <> claimHistory.date_paid Then
                transaction.payment_date = claimHistory.date_paid
            End If

        End Sub


        ''' <summary>
        ''' Возвращает строку с меняющимеся данными в старом формате (при менении строки в таблице операций строкой в таблице гашений)
        ''' В случае если ничего не меняется - пустая строка
        ''' </summary>
        ''' <param name="transaction"></param>
        ''' <param name="claimHistory"></param>
        ''' <returns>Строка данных в строковом представлении, по формату вхождения в наименование операции</returns>
        ''' <remarks></remarks>
        Public Shared Function DescribeClaimDifference( _
            ByVal transaction As AccountDS.AccountTransactionRow, _
            ByVal claimHistory As CreditorRegistryDS.CreditorClaimHistoryRow) As String

            ' Builds a comma-separated text of what SyncTransactionAmountAndDate would change. For
            ' example, differing amount and date give "сумма …руб., дата платежа …", with the
            ' number in #,0.00 form using the current culture's separators. The result is empty
            ' when nothing differs.
            Dim result As New Text.StringBuilder()

            ' Uses the same absolute-value test as SyncTransactionAmountAndDate, so the text
            ' matches exactly what that method overwrites.
            If Math.Abs(transaction.amount) <> claimHistory.sum_paid Then
                result.AppendFormat("сумма {0:#,0.00} руб.", claimHistory.sum_paid)
            End If

            If transaction.payment_date <> claimHistory.date_paid Then
                ' The separator is added only when an earlier part exists, so the text never
                ' starts with ", ".
                If result.Length > 0 Then
                    result.Append(", ")
                End If

                result.AppendFormat("дата платежа {0}", claimHistory.date_paid.ToShortDateString())
            End If

            Return result.ToString()
        End Function

        ''' <summary>
        ''' Возвращает строку с меняющимися данными в новом формате
        ''' В случае если ничего не меняется - пустая строка
        ''' </summary>
        ''' <param name="newRow"></param>
        ''' <param name="oldRow"></param>
        ''' <returns>Строка данных в строковом представлении, по формату вхождения в наименование операции</returns>
        ''' <remarks></remarks>
        Public Shared Function DescribeTransactionDifference( _
            newRow As GALRIRIX.GARTARO.Data.AccountDS.AccountTransactionRow, _
            oldRow As GALRIRIX.GARTARO.Data.AccountDS.AccountTransactionRow) As String
            Dim result = New Text.StringBuilder()

            ' Absolute values are compared on both sides, so a sign flip alone is not reported.
            ' For example, -200 against 200 adds nothing.
            If Math.Abs(newRow.amount) <> Math.Abs(oldRow.amount) Then
                result.AppendFormat("сумма {0:#,0.00} руб.", Math.Abs(newRow.amount))
            End If

            If newRow.payment_date <> oldRow.payment_date Then
                If result.Length > 0 Then
                    result.Append(", ")
                End If

                result.AppendFormat("дата платежа {0}", newRow.payment_date.ToShortDateString())
            End If


            ' Unlike the claim comparison, this one also reports a changed category, quoted in «».
            If newRow.category <> oldRow.category Then
                If result.Length > 0 Then
                    result.Append(", ")
                End If

                result.AppendFormat("вид расхода «{0}»", newRow.category)
            End If

            Return result.ToString()
        End Function

        ''' <summary>
        ''' Проведение для счета
        ''' </summary>
        ''' <param name="procedure"></param>
        ''' <param name="registry"></param>
        ''' <param name="amount"></param>
        ''' <param name="operationDate"></param>
        ''' <remarks></remarks>
        Public Shared Function BuildOutcomeTransactions( _
            ByVal procedure As ManagerProcedureDS.ManagerProcedureRow, _
            ByVal registry As CreditorRegistryDS, _
            ByVal amount As Decimal, _
            ByVal operationDate As Date) As AccountDS

            ' The resolution start date is used when present. Otherwise the procedure start date
            ' is used. A claim dated on or after this date is flagged as arising during the
            ' procedure.
            Dim startDate As Date
            If procedure.Isproc_start_resoluteNull Then
                startDate = procedure.procedure_start
            Else
                startDate = procedure.proc_start_resolute
            End If

            ' Only CreditorClaim(0) is used, so the registry must hold at least one claim row or
            ' the indexer throws.
            Dim accounts As AccountDS = BO.AccountBO.GetAll(procedure.manproc_id)
            Dim claim = registry.CreditorClaim(0)
            ' The main account is the first flagged is_main or with account_group 1. The group
            ' account is the first with account_group 0, and rows with a null group are skipped.
            Dim mainAccount = accounts.Account.FirstOrDefault( _
                                Function(acc) acc.is_main OrElse (Not acc.Isaccount_groupNull() AndAlso acc.account_group.Equals(1)))
            Dim groupAccount = accounts.Account.FirstOrDefault( _
                                Function(acc) Not acc.Isaccount_groupNull() AndAlso acc.account_group.Equals(0))
            ' Takes the debtor's first active account, or none.
            Dim deptorAccount = BO.DeptorAccountBO.GetByDeptorId(procedure.deptor_id).DeptorAccount.FirstOrDefault( _
                                Function(da As DeptorAccountDS.DeptorAccountRow) da.is_active)

            Dim result = New AccountDS()
            Dim outcomeRow = BO.AccountTransactionBO.NewAccountTransactionRow(result)

            ' Missing main or debtor accounts leave Guid.Empty rather than failing.
            outcomeRow.account_id = If(mainAccount Is Nothing, Guid.Empty, mainAccount.account_id)
            outcomeRow.deptor_account_id = If(deptorAccount Is Nothing, Guid.Empty, deptorAccount.deptor_account_id)
            outcomeRow.transaction_type = 2
            ' The payment is always stored as negative, whatever sign the caller passes. For
            ' example, both 1000 and -1000 become -1000.
            outcomeRow.amount = -1 * Math.Abs(amount)
            outcomeRow.transaction_date = operationDate
            outcomeRow.payment_date = operationDate
            outcomeRow.category = claim.commitment
            ' The claim's queue value picks the subcategory text. Queues outside 11–15 give an
            ' empty subcategory.
            outcomeRow.subcategory = GetQueueSubcategory(CInt(claim._queue))
            outcomeRow.payer = If(claim.Is_nameNull(), String.Empty, claim._name)
            outcomeRow.is_outcome_on_procedure = claim.claim_date >= startDate
            outcomeRow.cur_claim_id = claim.claim_id

            ' The current user is recorded as the row's author before the row is added to the
            ' result.
            AccessInspector.SetRowAuthor(outcomeRow, Global.CreditorClaims.GartaroState.CurrentUser, True, Global.CreditorClaims.GartaroState.CurrentUser)
            result.AccountTransaction.AddAccountTransactionRow(outcomeRow)

            ' The manager name is compared with the payer to decide whether a paired income row is
            ' needed.
            Dim managerName = BO.ManagerBO.GetManagerName(procedure.manager_id, False, Nothing, False)

            ' A second row is built only if the claim has a non-empty transaction_id that exists,
            ' that transaction lies on the group account, and the payer equals the manager name.
            If Not claim.Istransaction_idNull Then
                If Not claim.transaction_id.Equals(Guid.Empty) AndAlso BO.AccountTransactionBO.GetById(claim.transaction_id, Nothing).AccountTransaction.Count > 0 Then
                    If groupAccount IsNot Nothing AndAlso BO.AccountTransactionBO.GetById(claim.transaction_id, Nothing).AccountTransaction(0).account_id.Equals(groupAccount.account_id) AndAlso outcomeRow.payer = managerName Then
                        Dim incomeRow As AccountDS.AccountTransactionRow = BO.AccountTransactionBO.NewAccountTransactionRow(result)

                        ' Both rows share one new merge_id and type 3, which marks them as a
                        ' linked pair. In any other case the lone payment keeps type 2.
                        outcomeRow.merge_id = Guid.NewGuid()
                        incomeRow.merge_id = outcomeRow.merge_id
                        outcomeRow.transaction_type = 3
                        incomeRow.transaction_type = 3
                        ' The enclosing condition already requires groupAccount, so the Guid.Empty
                        ' branch is never taken here.
                        incomeRow.account_id = If(groupAccount Is Nothing, Guid.Empty, groupAccount.account_id)
                        incomeRow.transaction_date = outcomeRow.transaction_date
                        ' The income row mirrors the outcome with a positive amount. For example,
                        ' -1000 gives 1000. It also copies dates, category, subcategory, procedure
                        ' flag and claim id.
                        incomeRow.amount = Math.Abs(outcomeRow.amount)

                        incomeRow.transaction_date = outcomeRow.transaction_date
                        incomeRow.payment_date = outcomeRow.payment_date
                        incomeRow.category = outcomeRow.category
                        incomeRow.subcategory = outcomeRow.subcategory
                        incomeRow.is_outcome_on_procedure = outcomeRow.is_outcome_on_procedure
                        incomeRow.cur_claim_id = outcomeRow.cur_claim_id

                        AccessInspector.SetRowAuthor(incomeRow, Global.CreditorClaims.GartaroState.CurrentUser, True, Global.CreditorClaims.GartaroState.CurrentUser)
                        result.AccountTransaction.AddAccountTransactionRow(incomeRow)
                    End If
                End If
            End If
            ' The result holds one row, or two when a pair was built.
            Return result
        End Function

        ''' <summary>
        ''' Текст подкатегории операции по очередности требования
        ''' </summary>
        ''' <param name="queue">Тип очередности</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Shared Function GetQueueSubcategory(ByVal queue As Integer) As String
            ' Only queue codes 11–15 have a subcategory text. Any other value gives an empty
            ' string.
            Select Case queue
                Case 11
                    Return "Погашение текущего требования первой очереди"
                Case 12
                    Return "Погашение текущего требования второй очереди"
                Case 13
                    Return "Погашение текущего требования третьей очереди"
                Case 14
                    Return "Погашение текущего требования четвертой очереди"
                Case 15
                    Return "Погашение текущего требования пятой очереди"
                Case Else
                    Return String.Empty
            End Select
        End Function
#End Region

    End Class

End Namespace
