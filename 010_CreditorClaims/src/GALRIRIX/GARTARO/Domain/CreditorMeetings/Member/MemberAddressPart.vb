Imports Newtonsoft.Json

Namespace GALRIRIX.GARTARO.Domain.CreditorMeetings.Member

    ''' <summary>A picked part of an address (Model.Base.AddressField).</summary>
    Public Class MemberAddressPart
        Inherits MeetingJsonObject

        <JsonProperty("text")>
        Public Property Text As String
    End Class

End Namespace
