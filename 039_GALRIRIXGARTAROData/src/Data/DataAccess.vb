Namespace GALRIRIX.GARTARO.Data

    ''' <summary>
    ''' What every business object does with the database: fill a typed table from a query, write
    ''' a typed table's changes back (INSERT/UPDATE/DELETE by its primary key, over the columns the
    ''' table declares), run a command. Parameters are @p0, @p1, ... in the order given. The
    ''' commands run on the transaction's connection when one is given, else on g_Connection.
    ''' </summary>
    Public NotInheritable Class DataAccess

        ''' <summary>Marks a column that the database table holds (Update writes only these).</summary>
        Friend Const DbColumnProperty As String = "db"
        Friend Const DbTableProperty As String = "dbtable"

        Private Sub New()
        End Sub

        Public Shared Function CreateCommand(ByVal sql As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As DbCommand
            Dim conn As DbConnection = If(trans IsNot Nothing, CType(trans.Connection, DbConnection), DBCommon.GetConnection())
            Return CreateCommand(conn, sql, trans, args)
        End Function

        Private Shared Function CreateCommand(ByVal conn As DbConnection, ByVal sql As String, ByVal trans As IDbTransaction, ByVal args() As Object) As DbCommand
            Dim command = conn.CreateCommand()
            command.CommandText = sql
            command.Transaction = CType(trans, DbTransaction)
            For i = 0 To args.Length - 1
                Dim parameter = command.CreateParameter()
                parameter.ParameterName = "@p" & i
                parameter.Value = If(args(i), DBNull.Value)
                command.Parameters.Add(parameter)
            Next
            Return command
        End Function

        ''' <summary>Adds the rows of the query to the table (columns matched by name) and returns the table.</summary>
        Public Shared Function Fill(Of T As DataTable)(ByVal table As T, ByVal sql As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As T
            Using command = CreateCommand(sql, trans, args)
                Return FillFrom(command, table)
            End Using
        End Function

        Private Shared Function FillFrom(Of T As DataTable)(ByVal command As DbCommand, ByVal table As T) As T
            Dim adapter = DbProviderFactories.GetFactory(command.Connection).CreateDataAdapter()
            adapter.SelectCommand = command
            adapter.Fill(table)
            Return table
        End Function

        ''' <summary>
        ''' Fill on a connection the caller holds open, without a transaction (Nothing: g_Connection).
        ''' The connection comes first, so that Fill(table, sql, Nothing) keeps its one meaning.
        ''' </summary>
        Public Shared Function Fill(Of T As DataTable)(ByVal conn As IDbConnection, ByVal table As T, ByVal sql As String, ByVal ParamArray args() As Object) As T
            If conn Is Nothing Then Return Fill(table, sql, Nothing, args)
            Using command = CreateCommand(CType(conn, DbConnection), sql, Nothing, args)
                Return FillFrom(command, table)
            End Using
        End Function

        Public Shared Function Execute(ByVal sql As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As Integer
            Using command = CreateCommand(sql, trans, args)
                Return command.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>Execute on a connection the caller holds open, without a transaction (Nothing: g_Connection).</summary>
        Public Shared Function Execute(ByVal conn As IDbConnection, ByVal sql As String, ByVal ParamArray args() As Object) As Integer
            If conn Is Nothing Then Return Execute(sql, Nothing, args)
            Using command = CreateCommand(CType(conn, DbConnection), sql, Nothing, args)
                Return command.ExecuteNonQuery()
            End Using
        End Function

        Public Shared Function ExecuteScalar(ByVal sql As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As Object
            Using command = CreateCommand(sql, trans, args)
                Return command.ExecuteScalar()
            End Using
        End Function

        ''' <summary>Writes the added, changed and deleted rows of the table to its database table.</summary>
        Public Shared Function Update(ByVal table As DataTable, Optional ByVal trans As IDbTransaction = Nothing) As Integer
            Dim dbTable = If(CStr(table.ExtendedProperties(DbTableProperty)), table.TableName)
            Dim columns = table.Columns.Cast(Of DataColumn)().Where(Function(c) c.ExtendedProperties.ContainsKey(DbColumnProperty)).ToList()
            Dim keys = table.PrimaryKey
            If keys.Length = 0 Then Throw New BOException("У таблицы " & table.TableName & " нет первичного ключа")
            Dim count = 0
            For Each row In table.Rows.Cast(Of DataRow)().ToList()
                Dim args As New List(Of Object)
                Dim sql As String = Nothing
                Select Case row.RowState
                    Case DataRowState.Added
                        sql = String.Format("INSERT INTO {0} ({1}) VALUES ({2})", dbTable,
                                            String.Join(", ", columns.Select(Function(c) c.ColumnName)),
                                            String.Join(", ", columns.Select(Function(c, i) "@p" & i)))
                        args.AddRange(columns.Select(Function(c) row(c)))
                    Case DataRowState.Modified
                        sql = String.Format("UPDATE {0} SET {1} WHERE {2}", dbTable,
                                            String.Join(", ", columns.Select(Function(c, i) c.ColumnName & " = @p" & i)),
                                            String.Join(" AND ", keys.Select(Function(k, i) k.ColumnName & " = @p" & (columns.Count + i))))
                        args.AddRange(columns.Select(Function(c) row(c)))
                        args.AddRange(keys.Select(Function(k) row(k, DataRowVersion.Original)))
                    Case DataRowState.Deleted
                        sql = String.Format("DELETE FROM {0} WHERE {1}", dbTable,
                                            String.Join(" AND ", keys.Select(Function(k, i) k.ColumnName & " = @p" & i)))
                        args.AddRange(keys.Select(Function(k) row(k, DataRowVersion.Original)))
                End Select
                If sql IsNot Nothing Then
                    count += Execute(sql, trans, args.ToArray())
                    row.AcceptChanges()
                End If
            Next
            Return count
        End Function

    End Class

End Namespace
