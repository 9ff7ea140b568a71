Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>The actions each procedure type plans (ActionList). Pattern: ManagerBO.vb.</summary>
    Public NotInheritable Class ActionBO

        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal where As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As ActionDS
            Try
                Dim ds As New ActionDS()
                DataAccess.Fill(ds.Action, "SELECT * FROM ActionList " & where & " ORDER BY priority", trans, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении мероприятий", ex)
            End Try
        End Function

        Public Shared Function GetById(ByVal actionId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As ActionDS
            Return Load("WHERE action_id = @p0", trans, actionId)
        End Function

        Public Shared Function GetByProcedureId(ByVal procedureId As Guid, ByVal trans As IDbTransaction) As ActionDS
            Return Load("WHERE procedure_id = @p0", trans, procedureId)
        End Function

        Public Shared Sub Delete(ByVal actionId As Guid, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                DataAccess.Execute("DELETE FROM ActionList WHERE action_id = @p0", trans, actionId)
            Catch ex As Exception
                Throw New BOException("Ошибка при удалении мероприятия", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Adds an action of the user's own (custom) to the procedure type, planned for the procedure
        ''' manProcId only, last in priority; plannedDate set is the deadline the manager chose.
        ''' </summary>
        Public Shared Function InsertCustom(ByVal procedureId As Guid, ByVal manProcId As Guid, ByVal name As String, ByVal plannedDate As DateTime?) As Guid
            Dim actionId As Guid = Guid.NewGuid()
            Try
                ' The name is its description too: the work plan prints an action by its description.
                DataAccess.Execute("INSERT INTO ActionList (action_id, procedure_id, name, description, priority, type, custom) " &
                                   "SELECT @p0, @p1, @p2, @p2, COALESCE(MAX(priority), 0) + 1, 0, true FROM ActionList WHERE procedure_id = @p1", Nothing, actionId, procedureId, name)
                DataAccess.Execute("INSERT INTO ActionStatus (manproc_id, action_id, done_action, is_hided, deadline_modified, planned_date) VALUES (@p0, @p1, false, false, @p2, @p3)",
                                   Nothing, manProcId, actionId, plannedDate.HasValue, If(plannedDate.HasValue, CObj(plannedDate.Value), DBNull.Value))
                Return actionId
            Catch ex As Exception
                Throw New BOException("Ошибка при создании мероприятия", ex)
            End Try
        End Function

    End Class

End Namespace
