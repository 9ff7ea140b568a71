' The single method is meant to be called repeatedly. It reads the ExpiredSupport appointments,
' reuses the first one or builds a new one, then resets its dates and status. It then updates or
' inserts using the same count test it started with.
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Domain
Imports GARTARO.Domain

Namespace CreditorClaims
''' <summary>
''' Keeps one reminder to renew the technical support while the licence's support has expired:
''' creates it when none exists, moves it 7 days ahead once it is due (as BackupReminderTask does).
''' </summary>
Public Class SupportReminder

    Public Shared Sub AddOrUpdateExpiredSupportRemind()
        ' With no config, or with support not expired, nothing is done and any existing reminder
        ' is left as it is.
        If StartupModule.PendingConfig Is Nothing OrElse Not StartupModule.PendingConfig.IsSupportExpired Then Return
        Dim appointments = AppointmentBO.GetAppointmentsWithTypes(New AppointmentType() {AppointmentType.ExpiredSupport})
        Dim appointment As GARTARO.Domain.Appointment
        If appointments IsNot Nothing AndAlso appointments.Count > 0 Then
            appointment = appointments(0)
            ' The reminder is not yet due, so nothing is written and repeated calls before that
            ' date change nothing.
            If Date.Now <= appointment.AppointmentDate Then Return
        Else
            appointment = New GARTARO.Domain.Appointment() With {.ShortDescription = "Продлите техническую поддержку",
                .Description = "Срок технической поддержки истек: обновления программы и сервисы недоступны до ее продления.",
                .Type = AppointmentType.ExpiredSupport, .Histories = TaskHistoryHelper.CreateHistoryItem(GartaroState.CurrentUser)}
        End If
        ' A call at 10:00 sets the date to 10:00 seven days later and the end to 11:00.
        appointment.AppointmentDate = Date.Now.AddDays(7)
        appointment.AppointmentEndDate = appointment.AppointmentDate.AddHours(1)
        appointment.IsUnread = True
        appointment.Done = False
        ' An existing reminder keeps its author and assignee; only unset values are filled with
        ' the current user.
        If appointment.AuthorID = Nothing Then appointment.AuthorID = GartaroState.CurrentUser.Id
        If appointment.AssigneeId = Nothing Then appointment.AssigneeId = GartaroState.CurrentUser.Id
        appointment.UpdatedDate = Date.Now
        appointment.TaskStatus = TaskStatusType.Assigned
        ' The same test as above decides between updating the reused reminder and creating the new
        ' one.
        If appointments IsNot Nothing AndAlso appointments.Count > 0 Then
            AppointmentBO.UpdateAppointment(appointment)
        Else
            AppointmentBO.CreateAppointment(appointment, Nothing)
        End If
    End Sub
End Class
End Namespace
