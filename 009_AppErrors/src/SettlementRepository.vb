' Reads and writes rows of the Settlements table in a Directory through LocationCommands, over the
' shared Program._dbConnection. Each method builds its own LocationCommands, so no command state
' carries over between calls. Insert and update run inside a ReadCommitted transaction that is
' committed on success and rolled back on failure. Load and search run without a transaction and
' return a new Directory. Every failure reaches the caller as an AppException that carries a
' Russian message and the original exception.
Option Explicit On
Option Strict On

Public Class SettlementRepository

    ''' <summary>
    ''' Only rows in the Added state are sent. If there are none, GetChanges returns Nothing and the
    ''' Update call fails, which sends control to the rollback path.
    ''' </summary>
    Public Shared Function InsertSettlement(ByVal ds As Directory) As Long
        Dim da As LocationCommands = Nothing
        Dim ID As Long
        Try
            da = New LocationCommands(Program._dbConnection)
            da.Transaction = da.conn.BeginTransaction(System.Data.IsolationLevel.ReadCommitted)
            da.oleDBDA.InsertCommand.Transaction = da.Transaction
            ' Both the insert command and the identity query are enlisted before anything runs, so
            ' the new row and the ID read back share one transaction.
            da.selectIdentityCommand.Transaction = da.Transaction

            'добавляем запись
            da.oleDBDA.Update(ds.Settlements.GetChanges(DataRowState.Added))

            'используем проверку на соответствие, что команда сработала
            ID = CLng(da.selectIdentityCommand.ExecuteScalar())

            'принимаем транзакцию
            da.Transaction.Commit()

            ' The ID is returned only after Commit succeeds. If CLng cannot convert the scalar
            ' (for example a DBNull), it throws first and the insert is rolled back.
            Return ID

        Catch ex As Exception
            'отменяем
            If da IsNot Nothing AndAlso da.Transaction IsNot Nothing Then da.Transaction.Rollback()
            Throw New AppException("Ошибка при создании записи", ex)
        End Try
    End Function

    ''' <summary>
    ''' If no row matches ID, Fill leaves Settlements empty and the method returns normally rather
    ''' than throwing.
    ''' </summary>
    Public Shared Function LoadSettlement(ByVal ID As Long) As Directory
        Dim da As LocationCommands = Nothing
        Try
            da = New LocationCommands(Program._dbConnection)
            Dim ds = New Directory()

            'выберем запись
            da.oleDBDA.SelectCommand = da.selectCommand
            ' Added to a fresh command each call. The Long binds to the @id
            ' placeholder.
            da.oleDBDA.SelectCommand.Parameters.AddWithValue("@id", ID)
            da.oleDBDA.Fill(ds.Settlements)

            Return ds

        Catch ex As Exception
            Throw New AppException("Ошибка при получении записи", ex)
        End Try
    End Function

    ''' <summary>
    ''' Only Modified rows are sent, so added or deleted rows in ds are ignored here. Only the
    ''' update command is enlisted in the transaction.
    ''' </summary>
    Public Shared Sub UpdateSettlement(ByVal ds As Directory)
        Dim da As LocationCommands = Nothing
        Try
            da = New LocationCommands(Program._dbConnection)
            da.Transaction = da.conn.BeginTransaction(System.Data.IsolationLevel.ReadCommitted)
            da.oleDBDA.UpdateCommand.Transaction = da.Transaction

            'обновляем
            da.oleDBDA.Update(ds.Settlements.GetChanges(DataRowState.Modified))

            'принимаем транзакцию
            da.Transaction.Commit()

        Catch ex As Exception
            'отменяем транзакцию
            If da IsNot Nothing AndAlso da.Transaction IsNot Nothing Then
                ' A failing Rollback is swallowed, so the caller always gets the AppException that
                ' wraps the original error.
                Try
                    da.Transaction.Rollback()
                Catch
                End Try
            End If
            Throw New AppException("Ошибка при обновлении записи", ex)
        End Try
    End Sub

    ''' <summary>
    ''' An omitted filter stays the empty default and binds as "%" alone, the SQL wildcard for any
    ''' text.
    ''' </summary>
    Public Shared Function SearchSettlements(Optional ByVal FilterRegion As String = "", Optional ByVal FilterSubRegion As String = "", Optional ByVal FilterName As String = "", Optional ByVal FilterIndex As String = "") As Directory
        Dim da As LocationCommands
        Try
            da = New LocationCommands(Program._dbConnection)
            Dim ds = New Directory()

            da.oleDBDA.SelectCommand = da.selectAllCommand

            ' A trailing wildcard is appended, so "Abc" binds as "Abc%".
            FilterRegion += "%"
            FilterSubRegion += "%"
            FilterName += "%"
            FilterIndex += "%"

            ' These parameters go onto selectAllCommand, because SelectCommand was pointed at it
            ' above.
            da.oleDBDA.SelectCommand.Parameters.Add("@region", NpgsqlDbType.Varchar).Value = FilterRegion
            da.oleDBDA.SelectCommand.Parameters.Add("@subregion", NpgsqlDbType.Varchar).Value = FilterSubRegion
            da.oleDBDA.SelectCommand.Parameters.Add("@name", NpgsqlDbType.Varchar).Value = FilterName
            da.oleDBDA.SelectCommand.Parameters.Add("@index", NpgsqlDbType.Varchar).Value = FilterIndex

            da.oleDBDA.Fill(ds.Settlements)
            Return ds
        Catch ex As Exception
            Throw New AppException("Ошибка при получении списка населенных пунктов", ex)
        End Try
    End Function

End Class
