Imports Newtonsoft.Json

Namespace GALRIRIX.GARTARO.Domain.CreditorMeetings.Agenda

    ''' <summary>A candidate voted on, with the creditor who proposed them.</summary>
    Public Class CandidateHead
        Inherits MeetingJsonObject

        <JsonProperty("кандидат")>
        Public Property CandidateName As String
        <JsonProperty("кредитор")>
        Public Property CreditorName As String
    End Class

End Namespace
