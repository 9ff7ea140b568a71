Imports Newtonsoft.Json

Namespace GALRIRIX.GARTARO.Domain.CreditorMeetings.Agenda

    ''' <summary>A question of a meeting's agenda (keys as AssemblyAdapter reads them).</summary>
    Public Class Question
        Inherits MeetingJsonObject

        <JsonProperty("названиеВопроса")>
        Public Property Title As String
        <JsonProperty("принятоеРешение")>
        Public Property AcceptedDecision As String
        <JsonProperty("голосованиеПоВопросу")>
        Public Property Vote As DefaultVote
    End Class

End Namespace
