Namespace GALRIRIX.GARTARO.Data.DAO

    ''' <summary>Runs the queries that the document generators build themselves on the connection it is given.</summary>
    Public Class SystemDAO

        Private ReadOnly _connection As IDbConnection

        Public Sub New(ByVal connection As IDbConnection)
            _connection = connection
        End Sub

        ''' <summary>The first column of the first row of the query (Nothing when there is no row).</summary>
        Public Function ExecuteScalar(ByVal sql As String) As Object
            Using command = _connection.CreateCommand()
                command.CommandText = sql
                Return command.ExecuteScalar()
            End Using
        End Function

    End Class

End Namespace
