' Reads rows of the ViewMngProcAction view into a ViewMngProcActionDS, filtered by manager,
' procedure and debtor ids and ordered by a_priority, and works out an action's deadline as text.
' GetActionDeadline uses a manually set planned_date first. Otherwise it falls back to
' AutoDeadline, which reads the ManagerProcedure column that deadline_base names and adds
' deadline_days. GetDeadlineAuto describes that rule and asks AutoDeadline the same question, so
' the date and its description agree on whether a deadline exists.
Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>
    ''' The actions of each manager's procedure with their state (the view ViewMngProcAction), and
    ''' the deadline of an action: the date the manager set, else deadline_days after the date of
    ''' the procedure that deadline_base names (a column of ManagerProcedure).
    ''' </summary>
    Public NotInheritable Class ViewMngProcActionBO

        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal where As String, ByVal ParamArray args() As Object) As ViewMngProcActionDS
            Try
                Dim ds As New ViewMngProcActionDS()
                DataAccess.Fill(ds.ViewMngProcAction, "SELECT * FROM ViewMngProcAction " & where & " ORDER BY a_priority", Nothing, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении мероприятий процедуры", ex)
            End Try
        End Function

        Public Shared Function GetAll() As ViewMngProcActionDS
            ' An empty filter reads every row of the view.
            Return Load("")
        End Function

        Public Shared Function GetById(ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid) As ViewMngProcActionDS
            Return Load("WHERE manager_id = @p0 AND procedure_id = @p1 AND deptor_id = @p2", managerId, procedureId, deptorId)
        End Function

        Public Shared Function GetOneById(ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid, ByVal actionId As Guid) As ViewMngProcActionDS
            Return Load("WHERE manager_id = @p0 AND procedure_id = @p1 AND deptor_id = @p2 AND action_id = @p3", managerId, procedureId, deptorId, actionId)
        End Function

        ''' <summary>The deadline (dd.MM.yyyy, empty if none) and, in description, how it was set.</summary>
        Public Shared Function GetActionDeadline(ByVal action As ViewMngProcActionDS.ViewMngProcActionRow, ByVal procedure As ManagerProcedureDS.ManagerProcedureRow,
                                                 ByRef description As String) As String
            ' A manual date counts only when planned_date is set and deadline_modified is True; a
            ' null flag, a False flag or a null date falls through to the automatic rule.
            If Not action.Isplanned_dateNull() AndAlso Not action.Isdeadline_modifiedNull() AndAlso action.deadline_modified Then
                description = "Установлен вручную"
                Return action.planned_date.ToString("dd.MM.yyyy")
            End If
            Dim deadline = AutoDeadline(action, procedure)
            description = GetDeadlineAuto(action, procedure)
            Return If(deadline.HasValue, deadline.Value.ToString("dd.MM.yyyy"), String.Empty)
        End Function

        ''' <summary>How the rule of the action sets its deadline.</summary>
        Public Shared Function GetDeadlineAuto(ByVal action As ViewMngProcActionDS.ViewMngProcActionRow, ByVal procedure As ManagerProcedureDS.ManagerProcedureRow) As String
            ' Example: deadline_base "procedure_start" with deadline_days 10 gives "10 дн. от даты
            ' procedure_start"; a null deadline_days is shown as 0, matching AutoDeadline.
            If Not AutoDeadline(action, procedure).HasValue Then Return "Не определена"
            Return String.Format("{0} дн. от даты {1}", If(action.Isdeadline_daysNull(), 0, action.deadline_days), action.deadline_base)
        End Function

        Private Shared Function AutoDeadline(ByVal action As ViewMngProcActionDS.ViewMngProcActionRow, ByVal procedure As ManagerProcedureDS.ManagerProcedureRow) As DateTime?
            ' Nothing when deadline_base is null, names no column of the procedure's table, or
            ' that column holds no DateTime (DBNull for an unset date). A null deadline_days adds
            ' 0, so the deadline is the base date itself.
            If action.Isdeadline_baseNull() OrElse Not procedure.Table.Columns.Contains(action.deadline_base) Then Return Nothing
            Dim baseDate = procedure(action.deadline_base)
            If Not TypeOf baseDate Is DateTime Then Return Nothing
            Return CDate(baseDate).AddDays(If(action.Isdeadline_daysNull(), 0, action.deadline_days))
        End Function

    End Class

End Namespace
