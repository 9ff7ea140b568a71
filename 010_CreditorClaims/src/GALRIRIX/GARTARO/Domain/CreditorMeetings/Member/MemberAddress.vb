' Maps a member's address: the postcode, house, building and flat as plain strings, and the
' region, city and street as picked parts that hold a text.
Imports Newtonsoft.Json

Namespace GALRIRIX.GARTARO.Domain.CreditorMeetings.Member

    ''' <summary>A member's address (keys as Model.Base.AddressModel).</summary>
    Public Class MemberAddress
        Inherits MeetingJsonObject

        <JsonProperty("индекс")>
        Public Property Index As String
        <JsonProperty("субъект")>
        Public Property Subject As MemberAddressPart
        <JsonProperty("город")>
        Public Property City As MemberAddressPart
        <JsonProperty("улица")>
        Public Property Street As MemberAddressPart
        <JsonProperty("дом")>
        Public Property House As String
        ''' <summary>
        ''' The JSON keys, not the property names, decide which value lands here.
        ''' </summary>
        <JsonProperty("корпус")>
        Public Property Building As String
        <JsonProperty("квартира")>
        Public Property Housing As String
    End Class

End Namespace
