' Maps one meeting participant: the id, name, address, passport, status, voting right and
' registration under Russian keys, plus flags the page adds under their own names.
Imports Newtonsoft.Json

Namespace GALRIRIX.GARTARO.Domain.CreditorMeetings.Member

    ''' <summary>A participant of a meeting (keys as AssemblyAdapter reads the participants).</summary>
    Public Class CreditorMember
        Inherits MeetingJsonObject

        ''' <summary>
        ''' A missing id stays Nothing and is written back as an explicit null.
        ''' </summary>
        <JsonProperty("id", NullValueHandling:=NullValueHandling.Include)>
        Public Property Id As Guid?
        <JsonProperty("наименованиеУчастника")>
        Public Property FullName As String
        <JsonProperty("адрес")>
        Public Property Address As MemberAddress
        <JsonProperty("паспортныеДанные")>
        Public Property Passport As MemberPassport
        <JsonProperty("статус")>
        Public Property Status As String
        <JsonProperty("правоГолоса")>
        Public Property CanVote As Boolean
        <JsonProperty("зарегистрирован")>
        Public Property IsRegistred As Boolean
        Public Property IsChecked As Boolean
        ''' <summary>
        ''' Nullable, so an absent flag stays Nothing rather than False.
        ''' </summary>
        Public Property IsNotification As Boolean?
        Public Property ArrayType As String
    End Class

End Namespace
