' Reads the change log a page at a time and counts the entries a filter lets through, so a screen
' can show one page and the number of pages. Both queries share the same joins and the WHERE
' clause built by WhereSql. WhereSql puts the filter's values into a positional list (@p0, @p1,
' ...) in the order it adds them, and GetLogsByPage then adds LIMIT and OFFSET numbered after
' them. OrderSql turns the filter's sort choice into the ORDER BY clause.
Imports GARTARO.Domain

Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The log of the users' changes (Logs), read page by page through the log screen's filter.</summary>
    Public NotInheritable Class LogsBO

        ''' <summary>
        ''' Left joins keep entries that have no user or procedure. The count query needs the same
        ''' joins because WhereSql filters on U.login and on the procedure name.
        ''' </summary>
        Private Const FromSql As String =
            " FROM Logs L LEFT JOIN UserList U ON U.user_id = L.user_id " &
            "LEFT JOIN ManagerProcedure MP ON MP.manproc_id = L.manproc_id LEFT JOIN Deptor D ON D.deptor_id = MP.deptor_id " &
            "LEFT JOIN ProcedureList P ON P.procedure_id = MP.procedure_id"
        ''' <summary>
        ''' The debtor's name and the procedure's short name, trimmed. It serves as the shown column
        ''' and in the filter, so a name filter matches exactly what the screen shows.
        ''' </summary>
        Private Const ProcedureNameSql As String = "TRIM(COALESCE(D.name, '') || ' ' || COALESCE(P.shortname, ''))"

        Private Sub New()
        End Sub

        ''' <summary>The page (from 1) of rowsPerPage entries that the filter lets through, newest first unless it sorts otherwise.</summary>
        Public Shared Function GetLogsByPage(ByVal pageNum As Integer, ByVal rowsPerPage As Integer, ByVal filter As UserActionLogFilter,
                                             Optional ByVal trans As IDbTransaction = Nothing) As LogsDS
            Try
                Dim args As New List(Of Object)
                ' WhereSql runs before args.Count is read in this concatenation, so LIMIT and
                ' OFFSET take the next two numbers: with a start-date filter and an event filter
                ' they become @p2 and @p3.
                Dim sql = "SELECT L.*, COALESCE(U.login, '') AS _user_name, " & ProcedureNameSql & " AS _procedure_name" & FromSql & WhereSql(filter, args) &
                          " ORDER BY " & OrderSql(filter) & " LIMIT @p" & args.Count & " OFFSET @p" & (args.Count + 1)
                args.Add(rowsPerPage)
                ' Page 3 of 20 rows skips 40 entries; a page number below 1 gives offset 0, the
                ' first page.
                args.Add(Math.Max(pageNum - 1, 0) * rowsPerPage)
                Dim ds As New LogsDS()
                DataAccess.Fill(ds.Logs, sql, trans, args.ToArray())
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении журнала изменений", ex)
            End Try
        End Function

        ''' <summary>How many entries the filter lets through.</summary>
        Public Shared Function GetLogRowsCount(ByVal filter As UserActionLogFilter, Optional ByVal trans As IDbTransaction = Nothing) As Integer
            Dim args As New List(Of Object)
            ' Has no ORDER BY or LIMIT, and errors here reach the caller as thrown rather than as
            ' BOException.
            Return CInt(DataAccess.ExecuteScalar("SELECT COUNT(*)" & FromSql & WhereSql(filter, args), trans, args.ToArray()))
        End Function

        Public Shared Sub Update(ByVal ds As LogsDS, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                DataAccess.Update(ds.Logs, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении журнала изменений", ex)
            End Try
        End Sub

        ''' <summary>The conditions of the filter, their values added to args; an event matches by its beginning ("Удалена запись требования ...").</summary>
        Private Shared Function WhereSql(ByVal filter As UserActionLogFilter, ByVal args As List(Of Object)) As String
            Dim conditions As New List(Of String)
            ' The placeholder is formatted before the value is added, so the N in @pN is the
            ' value's index in args.
            Dim add = Sub(condition As String, value As Object)
                          conditions.Add(String.Format(condition, "@p" & args.Count))
                          args.Add(value)
                      End Sub
            If filter.DateBegin.HasValue Then add("L.date_change >= {0}", filter.DateBegin.Value)
            If filter.DateFinish.HasValue Then add("L.date_change <= {0}", filter.DateFinish.Value)
            ' A prefix match: the stored event must begin with ActEvent.
            If Not String.IsNullOrEmpty(filter.ActEvent) Then add("L.act_event LIKE {0} || '%'", filter.ActEvent)
            If Not String.IsNullOrEmpty(filter.AuthorUsername) Then add("U.login = {0}", filter.AuthorUsername)
            If Not String.IsNullOrEmpty(filter.ProcedureName) Then add(ProcedureNameSql & " = {0}", filter.ProcedureName)
            If Not String.IsNullOrEmpty(filter.NameSection) Then add("L.name_section = {0}", filter.NameSection)
            ' With no filter set this is an empty string, so every entry passes.
            Return If(conditions.Count = 0, String.Empty, " WHERE " & String.Join(" AND ", conditions))
        End Function

        Private Shared Function OrderSql(ByVal filter As UserActionLogFilter) As String
            Dim direction = If(filter.IsSortAscending, " ASC", " DESC")
            Select Case filter.SortBy
                Case UserActionLogSortBy.ДатаИзменения : Return "L.date_change" & direction
                ' Ties in the chosen column fall back to newest first.
                Case UserActionLogSortBy.НазваниеПроцедуры : Return "_procedure_name" & direction & ", L.date_change DESC"
                Case UserActionLogSortBy.Оператор : Return "_user_name" & direction & ", L.date_change DESC"
                Case UserActionLogSortBy.Событие : Return "L.act_event" & direction & ", L.date_change DESC"
                Case UserActionLogSortBy.Описание : Return "L.description" & direction & ", L.date_change DESC"
                Case UserActionLogSortBy.НазваниеРаздела : Return "L.name_section" & direction & ", L.date_change DESC"
            End Select
            ' A SortBy value not listed falls back to newest first, whatever IsSortAscending says.
            Return "L.date_change DESC"
        End Function

    End Class

End Namespace
