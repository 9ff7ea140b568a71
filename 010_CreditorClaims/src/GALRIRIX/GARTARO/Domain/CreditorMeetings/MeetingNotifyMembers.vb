' Maps the notified persons of a meeting's JSON: creditors, representatives and others as arrays,
' and the court, Rosreestr and SRO as single entries.
Imports Newtonsoft.Json

Namespace GALRIRIX.GARTARO.Domain.CreditorMeetings

    ''' <summary>The persons notified of a meeting, grouped as its participants (MeetingMembers).</summary>
    Public Class MeetingNotifyMembers
        Inherits MeetingJsonObject

        <JsonProperty("кредиторы")>
        Public Property Creditors As Member.NotifyMember()
        ''' <summary>
        ''' Court and Rosreestr carry no JsonProperty, so their JSON key is the property name
        ''' itself.
        ''' </summary>
        Public Property Court As Member.NotifyMember
        Public Property Rosreestr As Member.NotifyMember
        <JsonProperty("СРО")>
        Public Property SRO As Member.NotifyMember
        <JsonProperty("представители")>
        Public Property Representatives As Member.NotifyMember()
        <JsonProperty("иные")>
        Public Property AnyMembers As Member.NotifyMember()
    End Class

End Namespace
