Imports Newtonsoft.Json

Namespace GALRIRIX.GARTARO.Domain.CreditorMeetings.Member

    ''' <summary>A representative of a creditor of the debtor, as the meeting page edits it (kept whole as JSON).</summary>
    Public Class CreditorRepresentative
        Inherits MeetingJsonObject

        <JsonProperty("id")>
        Public Property Id As Guid
        Public Property CreditorContactId As Guid

    End Class

End Namespace
