Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>
    ''' The accounts (учётные группы) of a procedure. Amounts of AccountTransaction are signed
    ''' (an outcome is negative), so an account's rest is the sum of its transactions; its start
    ''' balance is a system transaction of type 5. Pattern: ManagerBO.vb.
    ''' </summary>
    Public NotInheritable Class AccountBO

        Private Sub New()
        End Sub

        Friend Const StartBalanceType As Short = 5

        Private Shared Function Load(ByVal where As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As AccountDS
            Try
                Dim ds As New AccountDS()
                DataAccess.Fill(ds.Account, "SELECT * FROM Account " & where & " ORDER BY account_name", trans, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении учётных групп", ex)
            End Try
        End Function

        ''' <summary>The accounts of the procedure.</summary>
        Public Shared Function GetAll(ByVal manprocId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As AccountDS
            Return Load("WHERE manproc_id = @p0", trans, manprocId)
        End Function

        Public Shared Function GetAllForSearch() As AccountDS
            Return Load("", Nothing)
        End Function

        ''' <summary>The account with its transactions.</summary>
        Public Shared Function GetById(ByVal accountId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As AccountDS
            Dim ds = Load("WHERE account_id = @p0", trans, accountId)
            DataAccess.Fill(ds.AccountTransaction, "SELECT * FROM AccountTransaction WHERE account_id = @p0 ORDER BY transaction_date", trans, accountId)
            Return ds
        End Function

        ''' <summary>The account alone, read outside any open transaction.</summary>
        Public Shared Function GetByIdWithoutOpenTransaction(ByVal accountId As Guid) As AccountDS
            Return Load("WHERE account_id = @p0", Nothing, accountId)
        End Function

        Public Shared Function GetByGroupAndManprocId(ByVal manprocId As Guid, ByVal accountGroup As Integer) As AccountDS
            Return Load("WHERE manproc_id = @p0 AND account_group = @p1", Nothing, manprocId, accountGroup)
        End Function

        ''' <summary>The rest of the account: the sum of its transactions dated up to the date.</summary>
        Public Shared Function CalculateRestAmount(ByVal accountId As Guid, ByVal toDate As DateTime) As Decimal
            Return CDec(DataAccess.ExecuteScalar("SELECT COALESCE(SUM(amount), 0) FROM AccountTransaction WHERE account_id = @p0 AND transaction_date <= @p1", Nothing, accountId, toDate))
        End Function

        ''' <summary>A new account with its own id, not yet added to the table.</summary>
        Public Shared Function NewAccountRow(ByVal ds As AccountDS) As AccountDS.AccountRow
            Dim row = ds.Account.NewAccountRow()
            row.account_id = Guid.NewGuid()
            row.inreport = True
            row.is_main = False
            Return row
        End Function

        ''' <summary>Saves the accounts of the set and gives each new one a start balance.</summary>
        Public Shared Sub Create(ByVal ds As AccountDS, ByVal startBalance As Decimal, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                Dim added = ds.Account.Where(Function(a) a.RowState = DataRowState.Added).ToList()
                DataAccess.Update(ds.Account, trans)
                For Each account In added
                    AddStartBalance(account.account_id, startBalance, trans)
                Next
            Catch ex As Exception
                Throw New BOException("Произошла ошибка при создании учётной группы", ex)
            End Try
        End Sub

        ''' <summary>Saves the imported accounts as they are, with the transactions that came with them.</summary>
        Public Shared Sub CreateToImport(ByVal ds As AccountDS, ByVal startBalance As Decimal, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                DataAccess.Update(ds.Account, trans)
                DataAccess.Update(ds.AccountTransaction, trans)
            Catch ex As Exception
                Throw New BOException("Произошла ошибка при создании учётной группы", ex)
            End Try
        End Sub

        Private Shared Sub AddStartBalance(ByVal accountId As Guid, ByVal amount As Decimal, ByVal trans As IDbTransaction)
            DataAccess.Execute("INSERT INTO AccountTransaction (transaction_id, account_id, transaction_type, transaction_date, payment_date, date_created, amount) " &
                               "VALUES (@p0, @p1, @p2, @p3, @p3, @p3, @p4)", trans, Guid.NewGuid(), accountId, StartBalanceType, DateTime.Now, amount)
        End Sub

        ''' <summary>Copies the account to the procedure, with the account's rest as its start balance.</summary>
        Public Shared Sub CopyAccountWithStartBalance(ByVal source As AccountDS.AccountRow, ByVal manprocId As Guid)
            Dim ds As New AccountDS()
            Dim row = NewAccountRow(ds)
            For Each column As DataColumn In ds.Account.Columns
                If column.ColumnName <> "account_id" Then row(column.ColumnName) = source(column.ColumnName)
            Next
            row.manproc_id = manprocId
            ds.Account.AddAccountRow(row)
            Create(ds, CalculateRestAmount(source.account_id, Date.MaxValue.Date))
        End Sub

        Public Shared Sub Update(ByVal ds As AccountDS, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                DataAccess.Update(ds.Account, trans)
            Catch ex As Exception
                Throw New BOException("Произошла ошибка при обновлении данных учётной группы", ex)
            End Try
        End Sub

        ''' <summary>Makes the account the main one of its procedure.</summary>
        Public Shared Sub SetMainAccount(ByVal accountId As Guid)
            DataAccess.Execute("UPDATE Account SET is_main = (account_id = @p0) WHERE manproc_id = (SELECT manproc_id FROM Account WHERE account_id = @p0)", Nothing, accountId)
        End Sub

        ''' <summary>Deletes the account with its transactions.</summary>
        Public Shared Sub Delete(ByVal accountId As Guid, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                DataAccess.Execute("DELETE FROM AccountTransaction WHERE account_id = @p0", trans, accountId)
                DataAccess.Execute("DELETE FROM Account WHERE account_id = @p0", trans, accountId)
            Catch ex As Exception
                Throw New BOException("Ошибка при удалении учётной группы", ex)
            End Try
        End Sub

    End Class

End Namespace
