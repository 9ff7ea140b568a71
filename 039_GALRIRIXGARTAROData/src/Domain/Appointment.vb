Namespace GARTARO.Domain

    ''' <summary>
    ''' What an appointment is (Appointments.type): the manager's own, a procedure action, an
    ''' action's status (outgoing, incoming letter), the backup reminder.
    ''' </summary>
    Public Enum AppointmentTypeEnum
        Appointment = 0
        Action = 1
        ActionStatusOgm = 2
        ActionStatusIsh = 3
        BackupDatabase = 4
        ExpiredSupport = 5
    End Enum

    ''' <summary>AppointmentTypeEnum under the name the backup reminder and AppointmentBO's filter use.</summary>
    Public Enum AppointmentType
        Appointment = AppointmentTypeEnum.Appointment
        Action = AppointmentTypeEnum.Action
        ActionStatusOgm = AppointmentTypeEnum.ActionStatusOgm
        ActionStatusIsh = AppointmentTypeEnum.ActionStatusIsh
        BackupDatabase = AppointmentTypeEnum.BackupDatabase
        ExpiredSupport = AppointmentTypeEnum.ExpiredSupport
    End Enum

    ''' <summary>Where a task stands (Appointments.task_status).</summary>
    Public Enum TaskStatusType
        Assigned = 0
        Actual = 1
        Accomplished = 2
        NotCompleted = 3
    End Enum

    ''' <summary>TaskStatusType under the name 013's database update uses.</summary>
    Public Enum TaskStatus
        Assigned = TaskStatusType.Assigned
        Actual = TaskStatusType.Actual
        Accomplished = TaskStatusType.Accomplished
        NotCompleted = TaskStatusType.NotCompleted
    End Enum

    ''' <summary>An appointment or task of the scheduler: a row of Appointments as AppointmentBO gives and takes it.</summary>
    Public Class Appointment
        Public Property ID As Guid
        Public Property ManProcID As Guid
        Public Property DebtorID As Guid
        Public Property RefID As Guid
        Public Property Type As AppointmentTypeEnum
        Public Property ShortDescription As String
        Public Property Description As String
        Public Property AppointmentDate As DateTime
        Public Property AppointmentEndDate As DateTime
        Public Property Done As Boolean
        Public Property IsUnread As Boolean
        Public Property UpdatedDate As DateTime
        Public Property GoogleEventId As String
        Public Property SendToGoogleCalendar As Boolean
        Public Property AuthorID As Guid
        Public Property AssigneeId As Guid
        ''' <summary>The task's history items, kept as JSON in Appointments.histories.</summary>
        Public Property Histories As List(Of String)
        Public Property TaskStatus As TaskStatusType
        ''' <summary>The debtor's name, shown beside the appointment.</summary>
        Public Property Debtor As String
        Public Property LawText As String
        Public Property Notes As String
        Public Property Address As String
    End Class

End Namespace
