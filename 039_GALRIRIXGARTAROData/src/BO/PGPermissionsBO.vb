' Asks PostgreSQL's pg_roles catalogue whether a role is a superuser, using the caller's
' connection and transaction.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>What the PostgreSQL role may do.</summary>
    Public NotInheritable Class PGPermissionsBO

        Private Sub New()
        End Sub

        Public Shared Function IsSuperuser(ByVal conn As IDbConnection, ByVal user As String, ByVal trans As IDbTransaction) As Boolean
            Using command = conn.CreateCommand()
                command.Transaction = trans
                command.CommandText = "SELECT rolsuper FROM pg_roles WHERE rolname = @p0"
                Dim parameter = command.CreateParameter()
                parameter.ParameterName = "@p0"
                parameter.Value = user
                command.Parameters.Add(parameter)
                Dim value = command.ExecuteScalar()
                ' An unknown role gives no row, so ExecuteScalar returns Nothing; that and a NULL
                ' rolsuper both give False, and only a true value gives True.
                Return value IsNot Nothing AndAlso Not IsDBNull(value) AndAlso CBool(value)
            End Using
        End Function

    End Class

End Namespace
