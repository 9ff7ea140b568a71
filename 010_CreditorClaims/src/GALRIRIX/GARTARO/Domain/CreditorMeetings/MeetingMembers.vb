' Maps a meeting's participants object, typing only the "иные" array; the base class keeps every
' other key.
Imports Newtonsoft.Json

Namespace GALRIRIX.GARTARO.Domain.CreditorMeetings

    ''' <summary>The participants of a meeting ("участники").</summary>
    Public Class MeetingMembers
        Inherits MeetingJsonObject

        <JsonProperty("иные")>
        Public Property AnyMembers As Member.CreditorMember()
    End Class

End Namespace
