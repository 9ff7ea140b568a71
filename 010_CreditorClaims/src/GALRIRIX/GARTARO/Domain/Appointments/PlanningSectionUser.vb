Namespace GALRIRIX.GARTARO.Domain.Appointments
''' <summary>A user tasks can be assigned to, as the planning page lists them.</summary>
Public Class PlanningSectionUser
    Public Property Id As Guid
    Public Property FullName As String
    Public Property Login As String
End Class
End Namespace
