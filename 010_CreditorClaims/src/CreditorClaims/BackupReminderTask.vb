' Keeps one backup-database reminder in the appointment store for the current user.
' CheckBackupReminder looks up appointments of the backup type. If there are none, it creates one
' due in fourteen days. If the first one's date has passed, it moves that same appointment
' fourteen days forward and marks it unread and not done. Both paths read
' GartaroState.CurrentUser, so a user must be set before the call.
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Domain
Imports GARTARO.Domain

Namespace CreditorClaims
Public Class BackupReminderTask

    Public Shared Sub CheckBackupReminder()
        Dim appointments = AppointmentBO.GetAppointmentsWithTypes(New AppointmentType() {AppointmentType.BackupDatabase})

        If appointments IsNot Nothing AndAlso appointments.Count > 0 Then
            ' Only the first returned appointment is checked, and a reminder still in the future
            ' is left alone, so repeated calls do nothing until it falls due.
            If Date.Now > appointments(0).AppointmentDate Then
                RescheduleBackupReminder(appointments(0))
            End If
        Else
            CreateBackupReminder()
        End If
    End Sub

    Private Shared Sub CreateBackupReminder()
        Dim appointment = New GARTARO.Domain.Appointment() With {.ShortDescription = "Сделайте резервную копию базы данных"}

        Dim builder As New Text.StringBuilder
        builder.AppendLine("1) Зайдите в основное меню программы.")
        builder.AppendLine("2) Выберите пункт ""Настройки приложения"".")
        builder.AppendLine("3) В разделе ""Резервное копирование"" нажмите на кнопку ""Создать"".")
        builder.AppendLine("4) Следуйте инструкциям мастера создания резервной копии базы данных.")
        appointment.Description = builder.ToString


        appointment.AppointmentDate = Date.Now.AddDays(14)
        ' The reminder spans one hour from its start, e.g. due at 10:00 it ends at 11:00.
        appointment.AppointmentEndDate = appointment.AppointmentDate.AddHours(1)
        appointment.Type = AppointmentType.BackupDatabase
        appointment.IsUnread = True
        appointment.UpdatedDate = Date.Now
        appointment.Histories = TaskHistoryHelper.CreateHistoryItem(GartaroState.CurrentUser)
        appointment.AuthorID = GartaroState.CurrentUser.Id
        appointment.AssigneeId = GartaroState.CurrentUser.Id
        appointment.TaskStatus = TaskStatusType.Assigned
        AppointmentBO.CreateAppointment(appointment, Nothing)
    End Sub

    Private Shared Sub RescheduleBackupReminder(appointment As GARTARO.Domain.Appointment)
        appointment.AppointmentDate = Date.Now.AddDays(14)
        appointment.AppointmentEndDate = appointment.AppointmentDate.AddHours(1)
        appointment.IsUnread = True
        appointment.Done = False
        ' Author and assignee are filled only when unset, so a reminder reassigned earlier keeps
        ' its owners.
        If appointment.AuthorID = Nothing Then appointment.AuthorID = GartaroState.CurrentUser.Id
        If appointment.AssigneeId = Nothing Then appointment.AssigneeId = GartaroState.CurrentUser.Id
        appointment.UpdatedDate = Date.Now
        appointment.TaskStatus = TaskStatusType.Assigned

        AppointmentBO.UpdateAppointment(appointment)
    End Sub
End Class
End Namespace
