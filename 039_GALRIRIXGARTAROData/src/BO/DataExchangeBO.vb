' Reads and writes three things: the per-procedure data exchange settings, each manager's consent
' to hand data on, and the exchange log. DataExchangeBO runs every read through Load, which adds a
' WHERE clause to one shared SELECT. That SELECT starts from ManagerProcedure, so procedures
' without settings still come back, with their flags off. Saving settings first makes sure a
' DataExchange row exists, then lets DataAccess.Update write the changes. ManagerDataExchangeBO
' stores consents by upsert. DataExchangeLogBO lists the log and inserts only newly added rows.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>
    ''' What each procedure hands on to the outside services (DataExchangeDS.DataExchange, one row
    ''' per procedure), with the debtor, the procedure's type and case number beside it.
    ''' A procedure without a row of its own reads as one with every flag off.
    ''' </summary>
    Public NotInheritable Class DataExchangeBO

        ''' <summary>
        ''' Ends in a space and has no WHERE, so each clause given to Load must start with "WHERE".
        ''' outcome_source_type and date_exchange_finish are not coalesced, so they stay NULL for a
        ''' procedure without a DataExchange row.
        ''' </summary>
        Private Const SelectSql As String =
            "SELECT mp.manproc_id, COALESCE(de.is_use_access_available, FALSE) AS is_use_access_available, " &
            "COALESCE(de.is_use_data_mart, FALSE) AS is_use_data_mart, COALESCE(de.is_use_data_mart_km, FALSE) AS is_use_data_mart_km, " &
            "COALESCE(de.is_use_data_mart_report, FALSE) AS is_use_data_mart_report, COALESCE(de.is_use_data_mart_rtt, FALSE) AS is_use_data_mart_rtt, " &
            "COALESCE(de.send_km_for_bidding, FALSE) AS send_km_for_bidding, de.outcome_source_type, de.date_exchange_finish, " &
            "d.name AS _debtor_name, p.name AS _procedure_type, mp.verdict_id AS _case_number " &
            "FROM ManagerProcedure mp LEFT JOIN DataExchange de ON de.manproc_id = mp.manproc_id " &
            "LEFT JOIN Deptor d ON d.deptor_id = mp.deptor_id LEFT JOIN ProcedureList p ON p.procedure_id = mp.procedure_id "

        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal conn As IDbConnection, ByVal where As String, ByVal ParamArray args() As Object) As DataExchangeDS
            Try
                Dim ds As New DataExchangeDS()
                DataAccess.Fill(conn, ds.DataExchange, SelectSql & where & " ORDER BY d.name", args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении настроек обмена данными", ex)
            End Try
        End Function

        Public Shared Function GetByManprocId(ByVal manProcId As Guid) As DataExchangeDS
            ' Unlike the manager queries, this passes no connection. The table is empty when no
            ' ManagerProcedure has this id.
            Return Load(Nothing, "WHERE mp.manproc_id = @p0", manProcId)
        End Function

        ''' <summary>The manager's open procedures.</summary>
        Public Shared Function GetProcedureListByManagerId(ByVal managerId As Guid, ByVal conn As IDbConnection) As DataExchangeDS
            ' A NULL closed counts as open.
            Return Load(conn, "WHERE mp.manager_id = @p0 AND NOT COALESCE(mp.closed, FALSE)", managerId)
        End Function

        ''' <summary>The manager's open procedures that hand anything on.</summary>
        Public Shared Function GetProceduresWithDataExchangeByManager(ByVal managerId As Guid, ByVal conn As IDbConnection) As DataExchangeDS
            ' The flags are not coalesced here. For a procedure with no DataExchange row they are
            ' NULL, so the OR is not TRUE and the procedure is left out. A procedure is kept only
            ' when at least one flag is TRUE.
            Return Load(conn, "WHERE mp.manager_id = @p0 AND NOT COALESCE(mp.closed, FALSE) AND (de.is_use_access_available OR de.is_use_data_mart " &
                        "OR de.is_use_data_mart_km OR de.is_use_data_mart_report OR de.is_use_data_mart_rtt OR de.send_km_for_bidding)", managerId)
        End Function

        ''' <summary>The settings of a new procedure: nothing handed on.</summary>
        Public Shared Sub CreateNew(ByVal manProcId As Guid)
            ' ON CONFLICT DO NOTHING lets this be called again for the same procedure. An existing
            ' row keeps its flags.
            DataAccess.Execute("INSERT INTO DataExchange (manproc_id, is_use_access_available, is_use_data_mart, is_use_data_mart_km, is_use_data_mart_report, " &
                               "is_use_data_mart_rtt, send_km_for_bidding) VALUES (@p0, FALSE, FALSE, FALSE, FALSE, FALSE, FALSE) ON CONFLICT (manproc_id) DO NOTHING", Nothing, manProcId)
        End Sub

        ''' <summary>Saves the changed rows (a procedure without a row of its own gets one).</summary>
        Public Shared Sub UpdateManagerProcedure(ByVal ds As DataExchangeDS)
            Try
                ' ToList fixes the set of rows before the loop changes their states.
                For Each row In ds.DataExchange.Where(Function(r) r.RowState = DataRowState.Modified OrElse r.RowState = DataRowState.Added).ToList()
                    ' Makes sure the database holds a row for this procedure, so the update below
                    ' has a row to change.
                    CreateNew(row.manproc_id)
                    ' SetModified works only on an Unchanged row, so AcceptChanges must come
                    ' first. Together they turn an Added row into a Modified one, and the table is
                    ' then written as updates to the row CreateNew guarantees.
                    row.AcceptChanges()
                    row.SetModified()
                Next
                DataAccess.Update(ds.DataExchange)
            Catch ex As Exception
                ' Failures from CreateNew and from Update both end up here.
                Throw New BOException("Ошибка при сохранении настроек обмена данными", ex)
            End Try
        End Sub

    End Class

    ''' <summary>The manager's consent to hand data on (DataExchangeDS.ManagerDataExchange).</summary>
    Public NotInheritable Class ManagerDataExchangeBO

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Upserts on manager_id keep at most one row per manager. The table is empty when the
        ''' manager has never stored a consent.
        ''' </summary>
        Public Shared Function GetByManagerId(ByVal managerId As Guid) As DataExchangeDS
            Dim ds As New DataExchangeDS()
            DataAccess.Fill(ds.ManagerDataExchange, "SELECT * FROM ManagerDataExchange WHERE manager_id = @p0", Nothing, managerId)
            Return ds
        End Function

        Public Shared Sub UpdateIsAcceptDatamart(ByVal managerId As Guid, ByVal accept As Boolean)
            ' A new row gets only the data mart consent, and is_accept_access is left to the
            ' column's default. For an existing row the access consent is not touched.
            DataAccess.Execute("INSERT INTO ManagerDataExchange (manager_id, is_accept_data_mart) VALUES (@p0, @p1) " &
                               "ON CONFLICT (manager_id) DO UPDATE SET is_accept_data_mart = @p1", Nothing, managerId, accept)
        End Sub

        ''' <summary>Stores both consents the row carries for its manager.</summary>
        Public Shared Sub UpdateAcceptStatusByManagerId(ByVal row As DataExchangeDS.ManagerDataExchangeRow)
            ' The consents are read through the untyped indexer, so a DBNull value reaches the
            ' query instead of throwing as the typed property would.
            DataAccess.Execute("INSERT INTO ManagerDataExchange (manager_id, is_accept_access, is_accept_data_mart) VALUES (@p0, @p1, @p2) " &
                               "ON CONFLICT (manager_id) DO UPDATE SET is_accept_access = @p1, is_accept_data_mart = @p2", Nothing,
                               row.manager_id, row("is_accept_access"), row("is_accept_data_mart"))
        End Sub

    End Class

    ''' <summary>The log of the exchanges with the outside services (DataExchangeLogDS).</summary>
    Public NotInheritable Class DataExchangeLogBO

        Private Sub New()
        End Sub

        ''' <summary>Every exchange, the latest first, with the user's login.</summary>
        Public Shared Function GetAll() As DataExchangeLogDS
            Dim ds As New DataExchangeLogDS()
            ' The LEFT JOIN keeps entries whose user_id matches no user; their _username is null.
            DataAccess.Fill(ds.DataExchangeLog, "SELECT l.*, u.login AS _username FROM DataExchangeLog l LEFT JOIN UserList u ON u.user_id = l.user_id " &
                            "ORDER BY l.start_date DESC", Nothing)
            Return ds
        End Function

        ''' <summary>Writes the new log rows on the connection the caller holds (Nothing: g_Connection).</summary>
        Public Shared Sub Insert(ByVal ds As DataExchangeLogDS, ByVal conn As IDbConnection)
            ' Only Added rows are written, and modified or deleted rows are ignored. ToList fixes
            ' the set before AcceptChanges changes the states.
            For Each row In ds.DataExchangeLog.Where(Function(r) r.RowState = DataRowState.Added).ToList()
                DataAccess.Execute(conn, "INSERT INTO DataExchangeLog (data_exchange_log_id, user_id, start_date, finish_date, description, filepath, is_started_by_timer) " &
                                   "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)", row.data_exchange_log_id, row("user_id"), row("start_date"), row("finish_date"),
                                   row("description"), row("filepath"), row("is_started_by_timer"))
                ' An accepted row is not written again by a later call. If an Execute throws, the
                ' rows before it are already accepted and the rest stay Added.
                row.AcceptChanges()
            Next
        End Sub

    End Class

End Namespace
