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

        Public Shared Sub Delete(ByVal transactionIds() As Guid, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                For Each id In transactionIds
                    DataAccess.Execute("DELETE FROM AccountTransaction WHERE transaction_id = @p0", trans, id)
                Next
            Catch ex As Exception
                Throw New BOException("Ошибка при удалении операции", ex)
            End Try
        End Sub

#Region "Accounting views (InternalDS)"

        Private Const SelectAll As String =
            "SELECT T.transaction_id, T.account_id, A.account_name, A.inreport, T.transaction_type, T.transaction_date, T.payment_date, " &
            "CASE WHEN T.amount > 0 THEN T.amount END AS income, CASE WHEN T.amount < 0 THEN -T.amount END AS outcome, " &
            "T.category, T.subcategory, T.notes, T.docnum, T.docdate, T.doctype, T.payer, T.payment_basing, T.deptor_account_id, T.merge_id, T.amount " &
            "FROM AccountTransaction T JOIN Account A ON A.account_id = T.account_id WHERE A.manproc_id = @p0 "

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
            Dim sql = "SELECT T.transaction_id, T.account_id, T.transaction_date, T.payment_date, T.category, T.subcategory, T.notes, T.docnum, T.docdate, T.doctype, T.payer, " &
                      amount & " AS amount FROM AccountTransaction T JOIN Account A ON A.account_id = T.account_id WHERE A.manproc_id = @p0 AND T.transaction_type = @p1" & condition
            Dim args As New List(Of Object) From {manprocId, transactionType}
            If accountId.HasValue Then sql &= " AND T.account_id = @p" & args.Count : args.Add(accountId.Value)
            If dateFrom.HasValue Then sql &= " AND T.transaction_date >= @p" & args.Count : args.Add(dateFrom.Value)
            If dateTo.HasValue Then sql &= " AND T.transaction_date <= @p" & args.Count : args.Add(dateTo.Value)
            DataAccess.Fill(table, sql & " ORDER BY T.transaction_date", Nothing, args.ToArray())
        End Sub

        ''' <summary>The balance of the transactions of the view dated up to the date.</summary>
        Public Shared Function GetBalance(ByVal ds As InternalDS, ByVal toDate As DateTime) As Decimal
            Return ds.AccountingAll.Where(Function(r) r.Istransaction_dateNull() OrElse r.transaction_date <= toDate).
                Sum(Function(r) If(r.IsincomeNull(), 0D, r.income) - If(r.IsoutcomeNull(), 0D, r.outcome))
        End Function

#End Region

    End Class

End Namespace
