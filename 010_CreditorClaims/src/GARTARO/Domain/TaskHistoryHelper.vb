Imports Newtonsoft.Json

Namespace GARTARO.Domain
''' <summary>The history items of a task (Appointment.Histories), one JSON object each.</summary>
Public NotInheritable Class TaskHistoryHelper

    Private Sub New()
    End Sub

    ''' <summary>The history of a new task: one item, its creation now by the user.</summary>
    Public Shared Function CreateHistoryItem(ByVal user As User) As List(Of String)
        Return New List(Of String) From {JsonConvert.SerializeObject(New With {.Date = Date.Now, .UserId = user.Id, .UserName = user.FullName})}
    End Function

End Class
End Namespace
