' Reads the analytics requests stored in the AnalyticsQuery table and writes changed ones back.
' Every lookup goes through Load, which adds a WHERE clause to one shared SELECT, sorts the newest
' start first and wraps any failure in a BOException. GetByEmail also records the e-mail it
' searched for in a Shared property. Because that property is Shared, every caller sees and
' overwrites the same value.
Namespace GALRIRIX.GARTARO.Data

    ''' <summary>The requests a user sent to the analytics service and their cached results (AnalyticsQuery).</summary>
    Public Class AnalyticsQueryBO

        ''' <summary>The e-mail whose requests the search last read (GetByEmail).</summary>
        Public Shared Property CurrentEmailForSearch As String

        Private Shared Function Load(ByVal where As String, ByVal ParamArray args() As Object) As AnalyticsQueryDS
            Try
                Dim ds As New AnalyticsQueryDS()
                ' The where text names its parameters @p0, @p1 and so on, in the order the
                ' arguments are passed. No transaction is given, so the read runs on its own. A
                ' filter that matches nothing returns an empty table, not an error.
                DataAccess.Fill(ds.AnalyticsQuery, "SELECT * FROM AnalyticsQuery " & where & " ORDER BY date_start DESC", Nothing, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении запросов аналитики", ex)
            End Try
        End Function

        Public Shared Function GetById(ByVal queryId As Guid) As AnalyticsQueryDS
            Return Load("WHERE analytics_query_id = @p0", queryId)
        End Function

        Public Shared Function GetByEmail(ByVal email As String) As AnalyticsQueryDS
            ' This is set before the query runs, so it keeps the e-mail even when the load then
            ' throws.
            CurrentEmailForSearch = email
            Return Load("WHERE user_email = @p0", email)
        End Function

        Public Shared Function GetByAccessAndEmail(ByVal access As Integer, ByVal email As String) As AnalyticsQueryDS
            Return Load("WHERE access = @p0 AND user_email = @p1", access, email)
        End Function

        ''' <summary>Writes the changed requests (a completed one's date and cache file).</summary>
        Public Shared Sub Update(ByVal ds As AnalyticsQueryDS, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                ' Only the rows whose state has changed in the table are written.
                DataAccess.Update(ds.AnalyticsQuery, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении запроса аналитики", ex)
            End Try
        End Sub

    End Class

End Namespace
