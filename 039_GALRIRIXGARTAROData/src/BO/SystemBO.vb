Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The named values of the database itself (SystemTable: VERSION, IDDATABASE, ...).</summary>
    Public NotInheritable Class SystemBO

        Private Sub New()
        End Sub

        ''' <summary>The value stored under the name, Nothing when there is none; read on conn when given.</summary>
        Public Shared Function GetSystemTableValue(ByVal name As String, Optional ByVal conn As IDbConnection = Nothing) As String
            Dim table = DataAccess.Fill(conn, New DataTable(), "SELECT value FROM SystemTable WHERE name = @p0", name)
            If table.Rows.Count = 0 OrElse IsDBNull(table.Rows(0)(0)) Then Return Nothing
            Return CStr(table.Rows(0)(0))
        End Function

        Public Shared Sub SetSystemTableValue(ByVal name As String, ByVal value As String)
            DataAccess.Execute("INSERT INTO SystemTable (name, value) VALUES (@p0, @p1) ON CONFLICT (name) DO UPDATE SET value = EXCLUDED.value", Nothing, name, value)
        End Sub

    End Class

End Namespace
