Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>
    ''' The transactions of the accounts (AccountTransaction): type 1 income, 2 outcome, 3 one half
    ''' of a transfer (the halves share merge_id), 5 the start balance; amounts are signed, an
    ''' outcome negative. Pattern: ManagerBO.vb.
    ''' </summary>
    Public NotInheritable Class AccountTransactionBO

        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal where As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As AccountDS
            Try
                Dim ds As New AccountDS()
                DataAccess.Fill(ds.AccountTransaction, "SELECT T.* FROM AccountTransaction T " & where & " ORDER BY T.transaction_date, T.date_created", trans, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении операций", ex)
            End Try
        End Function

        ''' <summary>The transaction, and the other half when it is a transfer.</summary>
        Public Shared Function GetById(ByVal transactionId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As AccountDS
            Return Load("WHERE T.transaction_id = @p0 OR T.merge_id = (SELECT merge_id FROM AccountTransaction WHERE transaction_id = @p0)", trans, transactionId)
        End Function

        Public Shared Function GetByAccountId(ByVal accountId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As AccountDS
            Return Load("WHERE T.account_id = @p0", trans, accountId)
        End Function

        Public Shared Function GetByTypeAccountId(ByVal accountId As Guid, ByVal transactionType As Short) As AccountDS
            Return Load("WHERE T.account_id = @p0 AND T.transaction_type = @p1", Nothing, accountId, transactionType)
        End Function

        Public Shared Function GetByCurrentClaimId(ByVal claimId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As AccountDS
            Return Load("WHERE T.cur_claim_id = @p0", trans, claimId)
        End Function

        Public Shared Function GetByDebtorAccountId(ByVal deptorAccountId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As AccountDS
            Return Load("WHERE T.deptor_account_id = @p0", trans, deptorAccountId)
        End Function

        ''' <summary>The transactions of the sale of the estate item.</summary>
        Public Shared Function GetRecordForItemId(ByVal itemId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As AccountDS
            Return Load("WHERE T.sale_item_id = @p0", trans, itemId)
        End Function

        Public Shared Function GetAllTransactionForSearch() As AccountDS
            Return Load("", Nothing)
        End Function

        ''' <summary>The transactions of the procedure's accounts, each with its account's group in _account_group.</summary>
        Public Shared Function GetSystemAmountsByManprocId(ByVal manprocId As Guid) As AccountDS
            Dim ds As New AccountDS()
            DataAccess.Fill(ds.AccountTransaction, "SELECT T.*, A.account_group AS _account_group FROM AccountTransaction T JOIN Account A ON A.account_id = T.account_id " &
                            "WHERE A.manproc_id = @p0 ORDER BY T.transaction_date", Nothing, manprocId)
            Return ds
        End Function

        ''' <summary>True when the account has transactions other than its start balance.</summary>
        Public Shared Function CheckAccountTransactionsByAccountId(ByVal accountId As Guid) As Boolean
            Return CLng(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM AccountTransaction WHERE account_id = @p0 AND COALESCE(transaction_type, 0) <> @p1", Nothing, accountId, AccountBO.StartBalanceType)) > 0
        End Function

        ''' <summary>A new transaction with its own id and creation date, not yet added to the table.</summary>
        Public Shared Function NewAccountTransactionRow(ByVal ds As AccountDS) As AccountDS.AccountTransactionRow
            Dim row = ds.AccountTransaction.NewAccountTransactionRow()
            row.transaction_id = Guid.NewGuid()
            row.date_created = DateTime.Now
            Return row
        End Function

        Public Shared Sub Update(ByVal ds As AccountDS, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                DataAccess.Update(ds.AccountTransaction, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении операции", ex)
            End Try
        End Sub

        Public Shared Sub Delete(ByVal transactionIds As IEnumerable(Of Guid), Optional ByVal trans As IDbTransaction = Nothing)
            Try
                For Each id In transactionIds
                    DataAccess.Execute("DELETE FROM AccountTransaction WHERE transaction_id = @p0", trans, id)
                Next
            Catch ex As Exception
                Throw New BOException("Ошибка при удалении операции", ex)
            End Try
        End Sub

        ''' <summary>
        ''' The income (type 1, not yet written) that the sale or the repayment of a debtor's claim
        ''' (DeptorsDebt, debtDebtId) brings to the account: isNotRepayment marks a sale
        ''' (sale_debtor_debt_id), else a repayment (debtor_debt_id). createdAutomatically only
        ''' says that no user keyed it in; nothing of it is stored.
        ''' </summary>
        Public Shared Function CreateNewIncomeForSaleObject(ByVal manprocId As Guid, ByVal accountId As Guid, ByVal sum As Double, ByVal description As String,
                                                            ByVal debtDebtId As Guid, ByVal isNotRepayment As Boolean, ByVal createdAutomatically As Boolean) As AccountDS
            Dim ds As New AccountDS()
            AddSaleObjectRow(ds, accountId, 1, CDec(sum), description, debtDebtId, isNotRepayment)
            Return ds
        End Function

        ''' <summary>
        ''' The part of a sale's proceeds that goes on to the deposits (account group 4), not yet
        ''' written: a transfer (two halves of type 3 with one merge_id) from the account to the
        ''' procedure's deposit account, or a plain outcome from the account where there is none.
        ''' </summary>
        Public Shared Function CreateNewTransferForSaleObject(ByVal manprocId As Guid, ByVal accountId As Guid, ByVal sum As Double, ByVal debtDebtId As Guid,
                                                              ByVal isNotRepayment As Boolean, ByVal description As String, ByVal createdAutomatically As Boolean) As AccountDS
            Dim ds As New AccountDS()
            Dim deposit = AccountBO.GetByGroupAndManprocId(manprocId, 4).Account.FirstOrDefault()
            If deposit Is Nothing Then
                AddSaleObjectRow(ds, accountId, 2, -CDec(sum), description, debtDebtId, isNotRepayment)
                Return ds
            End If
            Dim mergeId = Guid.NewGuid()
            AddSaleObjectRow(ds, accountId, 3, -CDec(sum), description, debtDebtId, isNotRepayment).merge_id = mergeId
            AddSaleObjectRow(ds, deposit.account_id, 3, CDec(sum), description, debtDebtId, isNotRepayment).merge_id = mergeId
            Return ds
        End Function

        Private Shared Function AddSaleObjectRow(ByVal ds As AccountDS, ByVal accountId As Guid, ByVal transactionType As Short, ByVal amount As Decimal,
                                                 ByVal description As String, ByVal debtDebtId As Guid, ByVal isNotRepayment As Boolean) As AccountDS.AccountTransactionRow
            Dim row = NewAccountTransactionRow(ds)
            row.account_id = accountId
            row.transaction_type = transactionType
            row.transaction_date = DateTime.Today
            row.amount = amount
            row.notes = description
            If debtDebtId <> Guid.Empty Then
                If isNotRepayment Then row.sale_debtor_debt_id = debtDebtId Else row.debtor_debt_id = debtDebtId
            End If
            ds.AccountTransaction.AddAccountTransactionRow(row)
            Return row
        End Function

        ''' <summary>
        ''' The ground of a payment built from its document: "type №number от date, category", with
        ''' the notes after it when withNotes; the type and date only go with a number.
        ''' </summary>
        Public Shared Function GetAutoBasingInfo(ByVal docnum As String, ByVal doctype As String, ByVal category As String, ByVal notes As String,
                                                 ByVal docdate As String, ByVal withNotes As Boolean) As String
            Dim parts As New List(Of String)
            If Not String.IsNullOrWhiteSpace(docnum) Then
                Dim doc = (If(doctype, "").Trim() & " №" & docnum.Trim()).Trim()
                If Not String.IsNullOrWhiteSpace(docdate) Then doc &= " от " & docdate.Trim()
                parts.Add(doc)
            End If
            If Not String.IsNullOrWhiteSpace(category) Then parts.Add(category.Trim())
            If withNotes AndAlso Not String.IsNullOrWhiteSpace(notes) Then parts.Add(notes.Trim())
            Return String.Join(", ", parts)
        End Function

        ''' <summary>The ground of the payment of the row: its payment_basing, else the one built from its document (GetAutoBasingInfo).</summary>
        Public Shared Function GetBasingInfo(ByVal row As InternalDS.AccountingAllRow, ByVal withNotes As Boolean) As String
            If Not row.Ispayment_basingNull() AndAlso Not String.IsNullOrWhiteSpace(row.payment_basing) Then Return row.payment_basing
            Return GetAutoBasingInfo(DBCommon.StringDBValue(row, "docnum"), DBCommon.StringDBValue(row, "doctype"), DBCommon.StringDBValue(row, "category"),
                                     DBCommon.StringDBValue(row, "notes"), If(row.IsdocdateNull(), String.Empty, row.docdate.ToShortDateString()), withNotes)
        End Function

#Region "Accounting views (InternalDS)"

        Private Const SelectAll As String =
            "SELECT T.transaction_id, T.account_id, A.account_name, A.inreport, T.transaction_type, T.transaction_date, T.payment_date, " &
            "CASE WHEN T.amount > 0 THEN T.amount END AS income, CASE WHEN T.amount < 0 THEN -T.amount END AS outcome, " &
            "T.category, T.subcategory, T.notes, T.docnum, T.docdate, T.doctype, T.payer, T.payment_basing, T.deptor_account_id, T.merge_id, T.amount, " &
            "SUM(T.amount) OVER (PARTITION BY T.account_id) AS balance FROM AccountTransaction T JOIN Account A ON A.account_id = T.account_id WHERE A.manproc_id = @p0 "

        ''' <summary>
        ''' The procedure's transactions (of one account unless accountId is empty) with income and
        ''' outcome apart; with inReportOnly only the accounts shown in reports.
        ''' </summary>
        Public Shared Function GetAll(ByVal manprocId As Guid, ByVal accountId As Guid, ByVal inReportOnly As Boolean) As InternalDS
            Dim ds As New InternalDS()
            DataAccess.Fill(ds.AccountingAll, SelectAll & "AND (@p1 = @p2 OR T.account_id = @p1)" &
                            If(inReportOnly, " AND COALESCE(A.inreport, true)", "") & " ORDER BY T.transaction_date", Nothing, manprocId, accountId, Guid.Empty)
            Return ds
        End Function

        ''' <summary>The incomes (type 1) of the procedure, of one account and in a period where given.</summary>
        Public Shared Function GetIncome(ByVal manprocId As Guid, Optional ByVal accountId As Guid? = Nothing, Optional ByVal dateFrom As DateTime? = Nothing, Optional ByVal dateTo As DateTime? = Nothing) As InternalDS
            Dim ds As New InternalDS()
            FillPart(ds.AccountingIncome, "T.amount", 1, manprocId, accountId, dateFrom, dateTo)
            Return ds
        End Function

        ''' <summary>The outcomes (type 2, amounts positive) of the procedure, of one account and in a period where given.</summary>
        Public Shared Function GetOutcome(ByVal manprocId As Guid, Optional ByVal accountId As Guid? = Nothing, Optional ByVal dateFrom As DateTime? = Nothing, Optional ByVal dateTo As DateTime? = Nothing) As InternalDS
            Dim ds As New InternalDS()
            FillPart(ds.AccountingOutcome, "-T.amount", 2, manprocId, accountId, dateFrom, dateTo)
            Return ds
        End Function

        ''' <summary>The outcomes from the manager's own funds (accounts of group 0).</summary>
        Public Shared Function GetOutcomeOwnFunds(ByVal manprocId As Guid) As InternalDS
            Dim ds As New InternalDS()
            FillPart(ds.AccountingOutcome, "-T.amount", 2, manprocId, Nothing, Nothing, Nothing, " AND A.account_group = 0")
            Return ds
        End Function

        Private Shared Sub FillPart(ByVal table As DataTable, ByVal amount As String, ByVal transactionType As Short, ByVal manprocId As Guid,
                                    ByVal accountId As Guid?, ByVal dateFrom As DateTime?, ByVal dateTo As DateTime?,
                                    Optional ByVal condition As String = "")
            Dim sql = "SELECT T.transaction_id, T.account_id, T.transaction_type, T.transaction_date, T.payment_date, T.category, T.subcategory, T.notes, T.docnum, T.docdate, T.doctype, T.payer, " &
                      amount & " AS amount FROM AccountTransaction T JOIN Account A ON A.account_id = T.account_id WHERE A.manproc_id = @p0 AND T.transaction_type = @p1" & condition
            Dim args As New List(Of Object) From {manprocId, transactionType}
            If accountId.HasValue Then sql &= " AND T.account_id = @p" & args.Count : args.Add(accountId.Value)
            If dateFrom.HasValue Then sql &= " AND T.transaction_date >= @p" & args.Count : args.Add(dateFrom.Value)
            If dateTo.HasValue Then sql &= " AND T.transaction_date <= @p" & args.Count : args.Add(dateTo.Value)
            DataAccess.Fill(table, sql & " ORDER BY T.transaction_date", Nothing, args.ToArray())
        End Sub

        ''' <summary>
        ''' The incomes and outcomes of the procedure that the summary's settings show: the account
        ''' groups (1, 2 the debtor's, 0 the manager's own funds, 4 deposits, 3 pledge; the amount is
        ''' repeated in deposit_amount or pledge_amount for those two), incomes (amount above 0) and
        ''' outcomes (below 0; unconfirmed ones and bank commissions only when asked), the period
        ''' unless for all time, and the last 50 unless ShowFirst50Rows is off. Start balances (type 5) stay out.
        ''' </summary>
        Public Shared Function GetAccountSummary(ByVal manprocId As Guid, ByVal settings As Global.GARTARO.Domain.AccountSummarySettings) As InternalDS
            Dim groups As New List(Of Integer)
            If settings.ShowDebtorAccountGroup Then groups.AddRange({1, 2})
            If settings.ShowManagerAccountGroup Then groups.Add(0)
            If settings.ShowDepositAccountGroup Then groups.Add(4)
            If settings.ShowPledgeAccountGroup Then groups.Add(3)
            Dim sql = "SELECT T.transaction_id, T.transaction_date, T.category, T.amount, " &
                      "CASE WHEN A.account_group = 4 THEN T.amount END AS deposit_amount, CASE WHEN A.account_group = 3 THEN T.amount END AS pledge_amount, " &
                      "CASE WHEN A.account_group = 0 THEN T.amount END AS manager_amount, CASE WHEN COALESCE(A.account_group, 1) IN (1, 2) THEN T.amount END AS debtor_amount, " &
                      "T.account_id, T.transaction_type, T.date_created, T.payer, COALESCE(T.payment_basing, '') AS information_note, " &
                      "COALESCE((SELECT cr.queue::text FROM CreditorClaim cc JOIN CreditorRegistry cr ON cr.registry_id = cc.registry_id WHERE cc.claim_id = T.cur_claim_id LIMIT 1), '') AS info_about_queue, " &
                      "CASE T.transaction_type WHEN 1 THEN 'Доход' WHEN 2 THEN 'Расход' WHEN 3 THEN 'Перенос ДС' ELSE '' END AS op, T.subcategory AS _subcategory, " &
                      "T.notes, T.docnum, T.doctype, COALESCE(T.income_is_confirmed, TRUE) AS income_is_confirmed, COALESCE(T.outcome_is_confirmed, TRUE) AS outcome_is_confirmed, " &
                      "T.cur_claim_id, T.debtor_debt_id, COALESCE(T.has_pinned_file, FALSE) AS has_pinned_file " &
                      "FROM AccountTransaction T JOIN Account A ON A.account_id = T.account_id " &
                      "WHERE A.manproc_id = @p0 AND T.transaction_type <> 5 AND COALESCE(A.account_group, 1) = ANY(@p1)"
            Dim args As New List(Of Object) From {manprocId, groups.ToArray()}
            If Not settings.ShowIncomes Then sql &= " AND T.amount <= 0"
            If Not settings.ShowOutcomes Then sql &= " AND T.amount >= 0"
            If Not settings.ShowUnacceptedOutcomes Then sql &= " AND NOT (T.amount < 0 AND NOT COALESCE(T.outcome_is_confirmed, TRUE))"
            If Not settings.ShowOutcomesOnBankCommision Then sql &= " AND NOT (T.amount < 0 AND COALESCE(T.category, '') || ' ' || COALESCE(T.subcategory, '') ILIKE '%комисси%банк%')"
            If Not settings.ShowForAllTime Then
                If settings.DateBegin.HasValue Then sql &= " AND T.transaction_date >= @p" & args.Count : args.Add(settings.DateBegin.Value.Date)
                sql &= " AND T.transaction_date < @p" & args.Count : args.Add(settings.DateEnd.Date.AddDays(1))
            End If
            sql &= " ORDER BY T.transaction_date DESC, T.date_created DESC"
            If settings.ShowFirst50Rows Then sql &= " LIMIT 50"
            Dim ds As New InternalDS()
            DataAccess.Fill(ds.AccountingSummary, "SELECT * FROM (" & sql & ") S ORDER BY transaction_date", Nothing, args.ToArray())
            Return ds
        End Function

        ''' <summary>The balance of the transactions of the view dated up to the date.</summary>
        Public Shared Function GetBalance(ByVal ds As InternalDS, ByVal toDate As DateTime) As Decimal
            Return ds.AccountingAll.Where(Function(r) r.Istransaction_dateNull() OrElse r.transaction_date <= toDate).
                Sum(Function(r) If(r.IsincomeNull(), 0D, r.income) - If(r.IsoutcomeNull(), 0D, r.outcome))
        End Function

#End Region

    End Class

End Namespace
