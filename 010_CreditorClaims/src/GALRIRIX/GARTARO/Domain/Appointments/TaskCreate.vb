' Carries one new task from the planning page to the code that stores it; no member has logic, and
' any id left unset stays Guid.Empty.
Imports GARTARO.Domain

Namespace GALRIRIX.GARTARO.Domain.Appointments
''' <summary>A new task as the planning page sends it (SchedulingPage.CreateNewTask).</summary>
Public Class TaskCreate
    Public Property Title As String
    Public Property Description As String
    ''' <summary>
    ''' Nullable, so a task given no begin date keeps Nothing here.
    ''' </summary>
    Public Property BeginDate As Date?
    Public Property EndDate As Date?
    Public Property ManProcId As Guid
    Public Property AuthorId As Guid
    Public Property AssigneeId As Guid
    Public Property TaskStatus As TaskStatusType
    Public Property SendToGoogleCalendar As Boolean
    Public Property Address As String
End Class
End Namespace
