' Maps a member's passport as series, number and issuer strings; the base class keeps any other
' passport key.
Imports Newtonsoft.Json

Namespace GALRIRIX.GARTARO.Domain.CreditorMeetings.Member

    ''' <summary>A member's passport (keys as AssemblyAdapter reads them).</summary>
    Public Class MemberPassport
        Inherits MeetingJsonObject

        <JsonProperty("серия")>
        Public Property Serial As String
        <JsonProperty("номер")>
        Public Property Number As String
        <JsonProperty("выдан")>
        Public Property GivenBy As String
    End Class

End Namespace
