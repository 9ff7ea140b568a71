' Maps a meeting's agenda, typing only the main questions; other keys survive through the base
' class.
Imports Newtonsoft.Json

Namespace GALRIRIX.GARTARO.Domain.CreditorMeetings

    ''' <summary>The agenda of a meeting ("вопросы").</summary>
    Public Class MeetingQuestions
        Inherits MeetingJsonObject

        <JsonProperty("основныеВопросы")>
        Public Property MainQuestions As Agenda.Question()
    End Class

End Namespace
