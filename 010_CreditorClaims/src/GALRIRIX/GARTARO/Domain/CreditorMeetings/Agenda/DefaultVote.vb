Imports Newtonsoft.Json

Namespace GALRIRIX.GARTARO.Domain.CreditorMeetings.Agenda

    ''' <summary>The voting on a question (keys as AssemblyDocService reads them).</summary>
    Public Class DefaultVote
        Inherits MeetingJsonObject

        <JsonProperty("кандидатыШапка")>
        Public Property CandidateHeads As CandidateHead()
    End Class

End Namespace
