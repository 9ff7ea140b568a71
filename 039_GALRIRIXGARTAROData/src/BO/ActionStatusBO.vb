' Tracks, for each procedure, the state of the actions planned from its type's ActionList, as one
' ActionStatus row per procedure and action. InsertActionStatuses seeds the rows from an ActionDS
' inside the caller's transaction. ChangeToDoneAction reads the row through GetByID, edits it in
' memory and writes it back through Update. Reads go through Load, which adds the action's name
' and priority.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>How far each planned action of a procedure has come (ActionStatus). Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class ActionStatusBO

        ''' <summary>
        ''' The LEFT JOIN keeps a status whose action row is gone; its name and priority come back
        ''' null, and PostgreSQL puts such rows last in the ascending priority order.
        ''' </summary>
        Private Const SelectSql As String =
            "SELECT S.*, A.name, A.priority FROM ActionStatus S LEFT JOIN ActionList A ON A.action_id = S.action_id "

        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal where As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As ActionStatusDS
            Try
                Dim ds As New ActionStatusDS()
                DataAccess.Fill(ds.ActionStatus, SelectSql & where & " ORDER BY A.priority", trans, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении состояния мероприятий", ex)
            End Try
        End Function

        Public Shared Function GetByID(ByVal manProcId As Guid, ByVal actionId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As ActionStatusDS
            ' Returns an empty dataset when the action is not planned for the procedure.
            Return Load("WHERE S.manproc_id = @p0 AND S.action_id = @p1", trans, manProcId, actionId)
        End Function

        Public Shared Function GetByProcedure(ByVal manProcId As Guid) As ActionStatusDS
            Return Load("WHERE S.manproc_id = @p0", Nothing, manProcId)
        End Function

        Public Shared Function GetCountByProcedure(ByVal manProcId As Guid) As Integer
            ' Zero when nothing is planned yet, for example before InsertActionStatuses has run
            ' for the procedure.
            Return CInt(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM ActionStatus WHERE manproc_id = @p0", Nothing, manProcId))
        End Function

        ''' <summary>Plans every action of the procedure type for the procedure manProcId (not yet done).</summary>
        Public Shared Sub InsertActionStatuses(ByVal trans As IDbTransaction, ByVal actions As ActionDS, ByVal manProcId As Guid)
            Try
                For Each action In actions.Action
                    ' A row already there is skipped, so seeding again keeps existing done flags
                    ' and dates. All inserts share trans, so they commit or roll back with the
                    ' caller's work.
                    DataAccess.Execute("INSERT INTO ActionStatus (manproc_id, action_id, done_action, is_hided, deadline_modified) " &
                                       "VALUES (@p0, @p1, false, false, false) ON CONFLICT DO NOTHING", trans, manProcId, action.action_id)
                Next
            Catch ex As Exception
                ' The first failing insert ends the loop; earlier inserts are undone only if the
                ' caller rolls back trans.
                Throw New BOException("Ошибка при создании мероприятий процедуры", ex)
            End Try
        End Sub

        ''' <summary>Marks the action done on doneDate, or not done (the date is cleared).</summary>
        Public Shared Sub ChangeToDoneAction(ByVal manProcId As Guid, ByVal actionId As Guid, ByVal done As Boolean, ByVal doneDate As DateTime)
            ' With no status row the loop does nothing and Update has nothing to write, so the
            ' call has no effect.
            Dim ds = GetByID(manProcId, actionId)
            For Each row In ds.ActionStatus
                row.done_action = done
                ' doneDate is ignored when done is False.
                If done Then row.done_date = doneDate Else row.Setdone_dateNull()
            Next
            Update(ds)
        End Sub

        Public Shared Sub Update(ByVal ds As ActionStatusDS, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                DataAccess.Update(ds.ActionStatus, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении состояния мероприятия", ex)
            End Try
        End Sub

        Public Shared Sub Delete(ByVal manProcId As Guid, ByVal actionId As Guid, Optional ByVal trans As IDbTransaction = Nothing)
            ' Unlike the other writes, errors here are not wrapped in BOException; a missing row
            ' is simply not deleted.
            DataAccess.Execute("DELETE FROM ActionStatus WHERE manproc_id = @p0 AND action_id = @p1", trans, manProcId, actionId)
        End Sub

    End Class

End Namespace
