' Reads and writes the scheduler rows of the Appointments table and maps them to and from the
' domain Appointment object. Every read goes through Load, which adds a WHERE clause to the shared
' SELECT, sorts by appointment date and wraps failures in a BOException. ToList turns rows into
' objects, and FillRow copies an object back into a row for CreateAppointment and
' UpdateAppointment. Tasks of type Action follow their ActionStatus in both directions: the task
' takes the deadline set by hand, the action's status, or a deadline worked out from the
' procedure's dates. Most methods take an optional transaction and pass it to every query they
' run, so a caller can group several changes.
Imports System.Runtime.Serialization.Json
Imports Appointment = GARTARO.Domain.Appointment
Imports AppointmentType = GARTARO.Domain.AppointmentType
Imports AppointmentTypeEnum = GARTARO.Domain.AppointmentTypeEnum
Imports TaskStatusType = GARTARO.Domain.TaskStatusType

Namespace GALRIRIX.GARTARO.Data.BO

    ''' <summary>
    ''' The scheduler (Appointments): the manager's own appointments and tasks, and the tasks that
    ''' stand for the planned actions of a procedure (type Action, ref_id the action) on their
    ''' deadline. Pattern: ManagerBO.vb.
    ''' </summary>
    Public NotInheritable Class AppointmentBO

        ' The debtor's name and, for an action's task, the action's law text and notes ride along.
        Private Const SelectSql As String =
            "SELECT A.*, D.name AS debtor_name, L.recommendations AS law_text, L.description AS notes FROM Appointments A " &
            "LEFT JOIN Deptor D ON D.deptor_id = A.debtor_id LEFT JOIN ActionList L ON A.type = 1 AND L.action_id = A.ref_id "

        Private Sub New()
        End Sub

        Private Shared Function Load(ByVal where As String, ByVal trans As IDbTransaction, ByVal ParamArray args() As Object) As AppointmentDS
            Try
                Dim ds As New AppointmentDS()
                ' The transaction is handed to the fill, so the read runs within the caller's
                ' transaction when one is given. The where text uses @p0, @p1 and so on, in the
                ' order of args.
                DataAccess.Fill(ds.Appointments, SelectSql & where & " ORDER BY A.appointment_date", trans, args)
                Return ds
            Catch ex As Exception
                Throw New BOException("Ошибка при получении мероприятий планировщика", ex)
            End Try
        End Function

        Public Shared Function GetAll(Optional ByVal trans As IDbTransaction = Nothing) As AppointmentDS
            Return Load("", trans)
        End Function

        Public Shared Function GetAppointmentByID(ByVal appointmentId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As AppointmentDS
            Return Load("WHERE A.appointment_id = @p0", trans, appointmentId)
        End Function

        Public Shared Function GetAppoinmentsByManProcID(ByVal manProcId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As AppointmentDS
            Return Load("WHERE A.manproc_id = @p0", trans, manProcId)
        End Function

        ''' <summary>The appointments that begin within the period; of the procedure manProcId, or of all with Guid.Empty.</summary>
        Public Shared Function GetAppointmentForExport(ByVal startDate As DateTime, ByVal endDate As DateTime, ByVal manProcId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As AppointmentDS
            ' Guid.Empty means no procedure filter. BETWEEN includes both ends of the period.
            If manProcId = Guid.Empty Then Return Load("WHERE A.appointment_date BETWEEN @p0 AND @p1", trans, startDate, endDate)
            Return Load("WHERE A.appointment_date BETWEEN @p0 AND @p1 AND A.manproc_id = @p2", trans, startDate, endDate, manProcId)
        End Function

        Public Shared Function GetAppointmentsWithTypes(ByVal types As AppointmentType(), Optional ByVal trans As IDbTransaction = Nothing) As List(Of Appointment)
            ' The type column is compared as integers, so the enum values are converted to an int
            ' array before going to ANY. An empty array matches no rows. A types value of Nothing
            ' fails in Select before any query runs.
            Return ToList(Load("WHERE A.type = ANY(@p0)", trans, types.Select(Function(t) CInt(t)).ToArray()))
        End Function

        ''' <summary>
        ''' The appointments that overlap the period and belong to one of the procedures given,
        ''' or to none (the manager's own).
        ''' </summary>
        Public Shared Function GetAppointmentsForPeriod(ByVal dateFrom As DateTime, ByVal dateTo As DateTime, ByVal procedures As ManagerProcedureDS, Optional ByVal trans As IDbTransaction = Nothing) As List(Of Appointment)
            ' When the procedure set is empty, the ANY test matches nothing, and only appointments
            ' without a procedure (or with Guid.Empty) are returned.
            Dim manProcIds = procedures.ManagerProcedure.Select(Function(mp) mp.manproc_id).ToArray()
            ' The test is for overlap, not for start inside the period: a row qualifies when it
            ' starts on or before dateTo and ends on or after dateFrom. A null end date counts as
            ' the start date. For example, with the period running from the 1st to the 31st, a
            ' task from the 28th of the previous month to the 2nd is returned, while one starting
            ' on the next month's 1st is not.
            Return ToList(Load("WHERE A.appointment_date <= @p1 AND coalesce(A.appointment_end_date, A.appointment_date) >= @p0 " &
                               "AND (A.manproc_id IS NULL OR A.manproc_id = @p3 OR A.manproc_id = ANY(@p2))", trans, dateFrom, dateTo, manProcIds, Guid.Empty))
        End Function

        Public Shared Function GetAppointmentsForMonth(ByVal year As Integer, ByVal month As Integer, ByVal procedures As ManagerProcedureDS, Optional ByVal trans As IDbTransaction = Nothing) As List(Of Appointment)
            Dim first = New DateTime(year, month, 1)
            ' The period ends one tick before the next month's 1st, so the whole last day falls
            ' under the <= test. The month must be between 1 and 12, or the DateTime constructor
            ' throws.
            Return GetAppointmentsForPeriod(first, first.AddMonths(1).AddTicks(-1), procedures, trans)
        End Function

        ''' <summary>The appointments of every procedure that begin on the day of appointmentDate.</summary>
        Public Shared Function GetAppointmentsForDate(ByVal appointmentDate As DateTime, Optional ByVal trans As IDbTransaction = Nothing) As List(Of Appointment)
            ' This is a half-open day: from midnight up to, but not including, the next midnight.
            ' Any time of day in appointmentDate is dropped first. The query has no procedure
            ' filter.
            Return ToList(Load("WHERE A.appointment_date >= @p0 AND A.appointment_date < @p1", trans, appointmentDate.Date, appointmentDate.Date.AddDays(1)))
        End Function

        ''' <summary>Writes the new appointment (a new id when it has none) and returns its id.</summary>
        Public Shared Function CreateAppointment(ByVal appointment As Appointment, Optional ByVal trans As IDbTransaction = Nothing) As Guid
            Try
                ' The new id is written back into the caller's object, so the caller holds the id
                ' that was stored.
                If appointment.ID = Guid.Empty Then appointment.ID = Guid.NewGuid()
                Dim ds As New AppointmentDS()
                Dim row = ds.Appointments.NewAppointmentsRow()
                FillRow(row, appointment)
                ds.Appointments.AddAppointmentsRow(row)
                DataAccess.Update(ds.Appointments, trans)
                Return appointment.ID
            Catch ex As Exception
                Throw New BOException("Ошибка при создании мероприятия планировщика", ex)
            End Try
        End Function

        Public Shared Sub UpdateAppointment(ByVal appointment As Appointment, Optional ByVal trans As IDbTransaction = Nothing)
            Try
                ' The reload gives a row in its database state, so the update writes only what
                ' FillRow changes. A missing id raises a BOException, which the catch below wraps
                ' in a second one.
                Dim ds = GetAppointmentByID(appointment.ID, trans)
                If ds.Appointments.Count = 0 Then Throw New BOException("Мероприятие не найдено: " & appointment.ID.ToString())
                FillRow(ds.Appointments(0), appointment)
                DataAccess.Update(ds.Appointments, trans)
            Catch ex As Exception
                Throw New BOException("Ошибка при сохранении мероприятия планировщика", ex)
            End Try
        End Sub

        Public Shared Sub UpdateAppointmentReadStatus(ByVal appointmentId As Guid, ByVal isUnread As Boolean)
            ' This runs without a transaction, and its errors reach the caller unwrapped.
            DataAccess.Execute("UPDATE Appointments SET is_unread = @p1 WHERE appointment_id = @p0", Nothing, appointmentId, isUnread)
        End Sub

        Public Shared Sub UpdateSendToGoogleCalendarAll(ByVal sendToGoogleCalendar As Boolean)
            ' There is no WHERE clause: this sets the flag on every appointment in the table.
            DataAccess.Execute("UPDATE Appointments SET send_to_google_calendar = @p0", Nothing, sendToGoogleCalendar)
        End Sub

        ''' <summary>True when the appointment was there and is deleted.</summary>
        Public Shared Function DeleteByID(ByVal appointmentId As Guid, Optional ByVal trans As IDbTransaction = Nothing) As Boolean
            Try
                ' The result is True only when a row was removed. An unknown id gives False, not
                ' an error.
                Return DataAccess.Execute("DELETE FROM Appointments WHERE appointment_id = @p0", trans, appointmentId) > 0
            Catch ex As Exception
                Throw New BOException("Ошибка при удалении мероприятия планировщика", ex)
            End Try
        End Function

        ''' <summary>Removes the task of the procedure's action.</summary>
        Public Shared Sub DeleteByActionID(ByVal manProcId As Guid, ByVal actionId As Guid, Optional ByVal trans As IDbTransaction = Nothing)
            ' Only the Action-type task that points to this action in this procedure is removed.
            ' The procedure's other tasks and the manager's own appointments are left alone.
            DataAccess.Execute("DELETE FROM Appointments WHERE manproc_id = @p0 AND ref_id = @p1 AND type = @p2", trans, manProcId, actionId, CInt(AppointmentTypeEnum.Action))
        End Sub

        ''' <summary>The action's task moved in the scheduler: the action's deadline follows it, as set by hand.</summary>
        Public Shared Sub UpdateActionByAppointment(ByVal appointment As Appointment, Optional ByVal trans As IDbTransaction = Nothing)
            ' The deadline_modified flag makes UpdateAppointmentsByManagerProcedure keep this date
            ' later, instead of working it out again from the procedure's dates.
            DataAccess.Execute("UPDATE ActionStatus SET planned_date = @p2, deadline_modified = TRUE WHERE manproc_id = @p0 AND action_id = @p1",
                               trans, appointment.ManProcID, appointment.RefID, appointment.AppointmentDate)
        End Sub

        ''' <summary>The action's deadline or done flag changed: its task follows, and is made when there is none yet.</summary>
        Public Shared Sub UpdateAppointmentByAction(ByVal manProcId As Guid, ByVal actionId As Guid, ByVal status As ActionStatusDS.ActionStatusRow, ByVal user As Object,
                                                    Optional ByVal trans As IDbTransaction = Nothing)
            ' A null done_action counts as not done.
            Dim done = Not status.Isdone_actionNull() AndAlso status.done_action
            ' Normally this finds the single task of the action. If several match, the loop below
            ' moves all of them.
            Dim ds = Load("WHERE A.manproc_id = @p0 AND A.ref_id = @p1 AND A.type = @p2", trans, manProcId, actionId, CInt(AppointmentTypeEnum.Action))
            If ds.Appointments.Count = 0 Then
                Dim action = ActionBO.GetById(actionId, trans)
                ' A procedure without a debtor, or one that is not found, gives Guid.Empty.
                ' NullIfEmpty then stores that as NULL.
                Dim debtorId = DataAccess.ExecuteScalar("SELECT deptor_id FROM ManagerProcedure WHERE manproc_id = @p0", trans, manProcId)
                ' If the action itself is not found, Nothing is passed, and the task gets empty
                ' name and description.
                CreateAppointment(NewActionAppointment(manProcId, If(IsDBNull(debtorId) OrElse debtorId Is Nothing, Guid.Empty, CType(debtorId, Guid)),
                                                       If(action.Action.Count = 0, Nothing, action.Action(0)), actionId, status.planned_date, done, user), trans)
                Return
            End If
            For Each row In ds.Appointments
                ' The start and end dates are set to the same value, so an action's task always
                ' ends on its start date.
                row.appointment_date = status.planned_date
                row.appointment_end_date = status.planned_date
                row.done = done
                row.task_status = If(done, TaskStatusType.Accomplished, TaskStatusType.Assigned)
                row.updated_date = DateTime.Now
            Next
            DataAccess.Update(ds.Appointments, trans)
        End Sub

        ''' <summary>A new procedure: a task for each of its actions whose deadline its dates already give.</summary>
        Public Shared Sub CreateAppointmentsByManProc(ByVal manProcRow As ManagerProcedureDS.ManagerProcedureRow, ByVal actions As ActionDS, ByVal user As Object,
                                                      Optional ByVal trans As IDbTransaction = Nothing)
            For Each action In actions.Action
                ' An action whose base date is not yet set on the procedure gets no task here.
                ' UpdateAppointmentByAction creates one later, once the action's status is saved.
                Dim deadline = ActionDeadline(action, manProcRow)
                If deadline.HasValue Then
                    CreateAppointment(NewActionAppointment(manProcRow.manproc_id, manProcRow.deptor_id, action, action.action_id, deadline.Value, False, user), trans)
                End If
            Next
        End Sub

        ''' <summary>
        ''' The procedure's data changed: its tasks take its debtor, and the tasks of its actions
        ''' without a deadline set by hand move to the deadline its dates now give.
        ''' </summary>
        Public Shared Sub UpdateAppointmentsByManagerProcedure(ByVal manProcRow As ManagerProcedureDS.ManagerProcedureRow, Optional ByVal trans As IDbTransaction = Nothing)
            Dim ds = GetAppoinmentsByManProcID(manProcRow.manproc_id, trans)
            For Each row In ds.Appointments
                row.debtor_id = manProcRow.deptor_id
                ' Only Action tasks that have a ref_id can have their date worked out again. Other
                ' tasks only take the new debtor and update time.
                If Not row.IstypeNull() AndAlso row.type = AppointmentTypeEnum.Action AndAlso Not row.Isref_idNull() Then
                    Dim modified = DataAccess.ExecuteScalar("SELECT deadline_modified FROM ActionStatus WHERE manproc_id = @p0 AND action_id = @p1", trans, row.manproc_id, row.ref_id)
                    Dim action = ActionBO.GetById(row.ref_id, trans)
                    ' The ActionStatus value may be missing or DBNull. Only a stored True keeps
                    ' the date set by hand; anything else lets the date be worked out again. If
                    ' the base date is now unset, the task keeps its old date.
                    If Not (TypeOf modified Is Boolean AndAlso CBool(modified)) AndAlso action.Action.Count > 0 Then
                        Dim deadline = ActionDeadline(action.Action(0), manProcRow)
                        If deadline.HasValue Then
                            row.appointment_date = deadline.Value
                            row.appointment_end_date = deadline.Value
                        End If
                    End If
                End If
                row.updated_date = DateTime.Now
            Next
            DataAccess.Update(ds.Appointments, trans)
        End Sub

        ''' <summary>deadline_days after the procedure's date that deadline_base names; Nothing when that date is unset.</summary>
        Private Shared Function ActionDeadline(ByVal action As ActionDS.ActionRow, ByVal procedure As ManagerProcedureDS.ManagerProcedureRow) As DateTime?
            ' deadline_base holds the name of a ManagerProcedure column. A name that is not a
            ' column gives no deadline rather than an error.
            If action.Isdeadline_baseNull() OrElse Not procedure.Table.Columns.Contains(action.deadline_base) Then Return Nothing
            Dim baseDate = procedure(action.deadline_base)
            ' A DBNull base date fails this test, so an unset procedure date gives Nothing.
            If Not TypeOf baseDate Is DateTime Then Return Nothing
            ' For example, a base date on the 10th with deadline_days 30 gives the 9th or 10th of
            ' the following month, depending on its length. A null deadline_days gives the base
            ' date itself.
            Return CDate(baseDate).AddDays(If(action.Isdeadline_daysNull(), 0, action.deadline_days))
        End Function

        Private Shared Function NewActionAppointment(ByVal manProcId As Guid, ByVal debtorId As Guid, ByVal action As ActionDS.ActionRow, ByVal actionId As Guid,
                                                     ByVal deadline As DateTime, ByVal done As Boolean, ByVal user As Object) As Appointment
            ' user is read late-bound. Any object with an Id that converts to a Guid works, and an
            ' object without one fails at run time. The same id is used as both author and
            ' assignee.
            Dim userId As Guid = If(user Is Nothing, Guid.Empty, CType(user.Id, Guid))
            Return New Appointment With {
                .ManProcID = manProcId, .DebtorID = debtorId, .RefID = actionId, .Type = AppointmentTypeEnum.Action,
                .ShortDescription = If(action Is Nothing OrElse action.IsnameNull(), String.Empty, action.name),
                .Description = If(action Is Nothing OrElse action.IsdescriptionNull(), String.Empty, action.description),
                .AppointmentDate = deadline, .AppointmentEndDate = deadline, .Done = done, .IsUnread = True, .UpdatedDate = DateTime.Now,
                .AuthorID = userId, .AssigneeId = userId, .Histories = New List(Of String)(),
                .TaskStatus = If(done, TaskStatusType.Accomplished, TaskStatusType.Assigned)}
        End Function

        Private Shared Sub FillRow(ByVal row As AppointmentDS.AppointmentsRow, ByVal appointment As Appointment)
            row.appointment_id = appointment.ID
            ' Guid.Empty is stored as NULL, and ToList turns NULL back into Guid.Empty, so the
            ' empty id survives a round trip.
            row("manproc_id") = NullIfEmpty(appointment.ManProcID)
            row("debtor_id") = NullIfEmpty(appointment.DebtorID)
            row("ref_id") = NullIfEmpty(appointment.RefID)
            row.type = appointment.Type
            ' A Nothing string is stored as NULL. An empty string stays an empty string.
            row("short_description") = If(appointment.ShortDescription, CObj(DBNull.Value))
            row("description") = If(appointment.Description, CObj(DBNull.Value))
            row.appointment_date = appointment.AppointmentDate
            ' An end date left at MinValue counts as unset and becomes the start date.
            row.appointment_end_date = If(appointment.AppointmentEndDate = DateTime.MinValue, appointment.AppointmentDate, appointment.AppointmentEndDate)
            row.done = appointment.Done
            row.is_unread = appointment.IsUnread
            ' An update date left at MinValue is replaced by the current time.
            row.updated_date = If(appointment.UpdatedDate = DateTime.MinValue, DateTime.Now, appointment.UpdatedDate)
            row("google_event_id") = If(appointment.GoogleEventId, CObj(DBNull.Value))
            row.send_to_google_calendar = appointment.SendToGoogleCalendar
            row("author_id") = NullIfEmpty(appointment.AuthorID)
            row("assignee_id") = NullIfEmpty(appointment.AssigneeId)
            ' A Nothing history is stored as the JSON of an empty list, not as NULL.
            row.histories = HistoriesToJson(If(appointment.Histories, New List(Of String)()))
            row.task_status = appointment.TaskStatus
            row("address") = If(appointment.Address, CObj(DBNull.Value))
        End Sub

        Private Shared Function ToList(ByVal ds As AppointmentDS) As List(Of Appointment)
            ' Each NULL becomes a default: Guid.Empty for ids, MinValue for dates, False for flags
            ' and 0 for the enums. Debtor, LawText and Notes come only from the joined columns of
            ' the shared SELECT. FillRow never writes them back.
            Return ds.Appointments.Select(Function(row) New Appointment With {
                .ID = row.appointment_id,
                .ManProcID = If(row.Ismanproc_idNull(), Guid.Empty, row.manproc_id),
                .DebtorID = If(row.Isdebtor_idNull(), Guid.Empty, row.debtor_id),
                .RefID = If(row.Isref_idNull(), Guid.Empty, row.ref_id),
                .Type = CType(If(row.IstypeNull(), 0, row.type), AppointmentTypeEnum),
                .ShortDescription = DBCommon.StringDBValue(row, "short_description"),
                .Description = DBCommon.StringDBValue(row, "description"),
                .AppointmentDate = If(row.Isappointment_dateNull(), DateTime.MinValue, row.appointment_date),
                .AppointmentEndDate = If(row.Isappointment_end_dateNull(), DateTime.MinValue, row.appointment_end_date),
                .Done = Not row.IsdoneNull() AndAlso row.done,
                .IsUnread = Not row.Isis_unreadNull() AndAlso row.is_unread,
                .UpdatedDate = If(row.Isupdated_dateNull(), DateTime.MinValue, row.updated_date),
                .GoogleEventId = DBCommon.StringDBValue(row, "google_event_id"),
                .SendToGoogleCalendar = Not row.Issend_to_google_calendarNull() AndAlso row.send_to_google_calendar,
                .AuthorID = If(row.Isauthor_idNull(), Guid.Empty, row.author_id),
                .AssigneeId = If(row.Isassignee_idNull(), Guid.Empty, row.assignee_id),
                .Histories = HistoriesFromJson(DBCommon.StringDBValue(row, "histories")),
                .TaskStatus = CType(If(row.Istask_statusNull(), 0, row.task_status), TaskStatusType),
                .Debtor = DBCommon.StringDBValue(row, "debtor_name"),
                .LawText = DBCommon.StringDBValue(row, "law_text"),
                .Notes = DBCommon.StringDBValue(row, "notes"),
                .Address = DBCommon.StringDBValue(row, "address")}).ToList()
        End Function

        Private Shared Function NullIfEmpty(ByVal id As Guid) As Object
            ' CObj makes both branches Object, so the Guid is boxed and not converted to DBNull's
            ' type.
            Return If(id = Guid.Empty, CObj(DBNull.Value), id)
        End Function

        ' The task's history: a JSON array of strings (013's update writes "[]").
        Private Shared Function HistoriesToJson(ByVal histories As List(Of String)) As String
            Using stream As New MemoryStream()
                ' DataContractJsonSerializer writes the list as a JSON array of strings.
                Call New DataContractJsonSerializer(GetType(List(Of String))).WriteObject(stream, histories)
                Return Encoding.UTF8.GetString(stream.ToArray())
            End Using
        End Function

        Private Shared Function HistoriesFromJson(ByVal json As String) As List(Of String)
            ' A null, empty or blank value gives an empty list. Text that is not such an array
            ' makes the serializer throw.
            If String.IsNullOrWhiteSpace(json) Then Return New List(Of String)()
            Using stream As New MemoryStream(Encoding.UTF8.GetBytes(json))
                Return CType(New DataContractJsonSerializer(GetType(List(Of String))).ReadObject(stream), List(Of String))
            End Using
        End Function

    End Class

End Namespace
