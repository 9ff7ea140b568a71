' Maps one notified person with the same Russian keys a participant uses for the id, name, address
' and passport, but without status or voting fields.
Imports Newtonsoft.Json

Namespace GALRIRIX.GARTARO.Domain.CreditorMeetings.Member

    ''' <summary>A person notified of a meeting.</summary>
    Public Class NotifyMember
        Inherits MeetingJsonObject

        <JsonProperty("id", NullValueHandling:=NullValueHandling.Include)>
        Public Property Id As Guid?
        <JsonProperty("наименованиеУчастника")>
        Public Property FullName As String
        <JsonProperty("адрес")>
        Public Property Address As MemberAddress
        <JsonProperty("паспортныеДанные")>
        Public Property Passport As MemberPassport
        ''' <summary>
        ''' No JsonProperty, so its key is the property name.
        ''' </summary>
        Public Property IsChecked As Boolean
    End Class

End Namespace
