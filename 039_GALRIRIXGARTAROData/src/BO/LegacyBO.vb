Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>
    ''' Who works in the database now: the sessions of the program's database (PostgreSQL's
    ''' pg_stat_activity), as the update and the maintenance ask before they take it over.
    ''' </summary>
    Public NotInheritable Class LegacyBO

        Private Sub New()
        End Sub

        ''' <summary>The sessions open on the program's database: "user@address" each.</summary>
        Public Shared Function GetActiveUserList() As List(Of String)
            Dim table = DataAccess.Fill(New DataTable(), "SELECT usename || '@' || COALESCE(host(client_addr), 'local') FROM pg_stat_activity " &
                                        "WHERE datname = current_database() AND backend_type = 'client backend'", Nothing)
            Return table.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0))).ToList()
        End Function

        Public Shared Function GetActiveUserCount() As Integer
            Return GetActiveUserList().Count
        End Function

    End Class

End Namespace
