' Tests a procedure's calendar tasks: those made from its actions' deadlines and the manager's own
' tasks. NewProcedure saves a debtor and a procedure that starts on a fixed day, then reloads
' them. The action test inserts actions, creates their statuses and tasks, and follows changes
' both ways between a task and its action status before deleting the task. The own-task test
' writes, reads, updates and deletes one task, and removes it in Finally so it does not stay in
' the shared database.
Imports GARTARO.Domain

Public Class AppointmentTests
    Implements IClassFixture(Of DatabaseFixture)

    Public Sub New(ByVal fixture As DatabaseFixture)
    End Sub

    ''' <summary>
    ''' Reloads the saved procedure by the id Create returns, so the caller gets the stored row with
    ''' its manproc_id.
    ''' </summary>
    Private Shared Function NewProcedure(ByVal deptorName As String) As ManagerProcedureDS
        Dim deptors As New DeptorDS()
        deptors.Deptor.AddDeptorRow(DeptorBO.NewDeptorRow(deptors))
        deptors.Deptor(deptors.Deptor.Count - 1).name = deptorName
        Dim ds As New ManagerProcedureDS()
        Dim row = ManagerProcedureBO.NewManagerProcedureRow(ds)
        ds.ManagerProcedure.AddManagerProcedureRow(row)
        row.manager_id = Guid.NewGuid()
        row.deptor_id = DeptorBO.Create(deptors)
        row.procedure_id = Guid.NewGuid()
        row.procedure_start = New Date(2024, 3, 1)
        Return ManagerProcedureBO.GetByManProcId(ManagerProcedureBO.Create(ds))
    End Function

    ' A new procedure gets a task for each action its dates set a deadline for; moving the task
    ' moves the action's deadline, and the action done marks its task done.
    <Fact>
    Public Sub ActionTasksFollowTheProcedure()
        Dim procedure = NewProcedure("ООО «Календарь»").ManagerProcedure(0)
        Dim actionId = Guid.NewGuid()
        ' The deadline is deadline_days after the column named in deadline_base: 10 days after the
        ' procedure start gives the 11th of the start month. The second action counts from
        ' close_date, which NewProcedure leaves unset.
        DataAccess.Execute("INSERT INTO ActionList (action_id, procedure_id, name, recommendations, priority, deadline_days, deadline_base) VALUES (@p0, @p1, 'Опубликовать сообщение', 'ст. 28', 1, 10, 'procedure_start')",
                           Nothing, actionId, procedure.procedure_id)
        DataAccess.Execute("INSERT INTO ActionList (action_id, procedure_id, name, priority, deadline_days, deadline_base) VALUES (@p0, @p1, 'Без срока', 2, 5, 'close_date')",
                           Nothing, Guid.NewGuid(), procedure.procedure_id)
        Dim actions = ActionBO.GetByProcedureId(procedure.procedure_id, Nothing)
        ' Statuses are created before the tasks; the later steps read and update the status of
        ' each action.
        ActionStatusBO.InsertActionStatuses(Nothing, actions, procedure.manproc_id)

        AppointmentBO.CreateAppointmentsByManProc(procedure, actions, New With {.Id = Guid.NewGuid()}, Nothing)

        ' Single shows that only the dated action produced a task in the month. The task carries
        ' the debtor's name and the action's recommendations as LawText.
        Dim task = AppointmentBO.GetAppointmentsForMonth(2024, 3, ManagerProcedureBO.GetByManProcId(procedure.manproc_id), Nothing).
            Single(Function(a) a.ManProcID = procedure.manproc_id)
        Assert.Equal(New Date(2024, 3, 11), task.AppointmentDate)
        Assert.Equal(AppointmentTypeEnum.Action, task.Type)
        Assert.Equal("ООО «Календарь»", task.Debtor)
        Assert.Equal("ст. 28", task.LawText)

        task.AppointmentDate = New Date(2024, 3, 20)
        ' Moving the task to the 20th writes that date into the action status as planned_date.
        AppointmentBO.UpdateActionByAppointment(task)
        Dim status = ActionStatusBO.GetByID(procedure.manproc_id, actionId).ActionStatus(0)
        Assert.Equal(New Date(2024, 3, 20), status.planned_date)

        status.done_action = True
        AppointmentBO.UpdateAppointmentByAction(procedure.manproc_id, actionId, status, Nothing, Nothing)
        ' Single over all the procedure's appointments shows that the action counting from
        ' close_date made no task. Marking the action done has marked its task done and kept the
        ' moved date.
        Dim row = AppointmentBO.GetAppoinmentsByManProcID(procedure.manproc_id).Appointments.Single()
        Assert.True(row.done)
        Assert.Equal(New Date(2024, 3, 20), row.appointment_date)

        AppointmentBO.DeleteByActionID(procedure.manproc_id, actionId)
        Assert.Equal(0, AppointmentBO.GetAppoinmentsByManProcID(procedure.manproc_id).Appointments.Count)
    End Sub

    ' The manager's own task is written with its history, found by its type and deleted once.
    <Fact>
    Public Sub OwnTaskIsKeptWithItsHistory()
        Dim id = AppointmentBO.CreateAppointment(New Appointment With {
            .Type = AppointmentTypeEnum.BackupDatabase, .ShortDescription = "Резервная копия", .AppointmentDate = New Date(2030, 1, 5),
            .Histories = New List(Of String) From {"Создано: ""Иванов"""}, .Address = "Тверь"})
        Try
            Dim found = AppointmentBO.GetAppointmentsWithTypes({AppointmentType.BackupDatabase}).Single(Function(a) a.ID = id)
            Assert.Equal({"Создано: ""Иванов"""}, found.Histories)
            Assert.Equal("Тверь", found.Address)
            ' With no end date given, the end date comes back equal to the start date.
            Assert.Equal(found.AppointmentDate, found.AppointmentEndDate)

            found.Done = True
            AppointmentBO.UpdateAppointment(found)
            Assert.True(AppointmentBO.GetAppointmentByID(id).Appointments(0).done)
        Finally
            ' Deleting in Finally removes the task even when an assertion fails. DeleteByID
            ' reports True when a row was removed and False when none was left.
            Assert.True(AppointmentBO.DeleteByID(id))
        End Try
        Assert.False(AppointmentBO.DeleteByID(id))
    End Sub

End Class
