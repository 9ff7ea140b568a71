' Maps one creditors' committee member, with the id, name and voting flags under Russian keys and
' the name parts under their own names.
Imports Newtonsoft.Json

Namespace GALRIRIX.GARTARO.Domain.CreditorMeetings.Member

    ''' <summary>A member of the creditors' committee.</summary>
    Public Class CommCreditorMember
        Inherits MeetingJsonObject

        ''' <summary>
        ''' Include writes a missing id back as an explicit null instead of dropping the key.
        ''' </summary>
        <JsonProperty("id", NullValueHandling:=NullValueHandling.Include)>
        Public Property Id As Guid?
        <JsonProperty("наименованиеУчастника")>
        Public Property FullName As String
        ''' <summary>
        ''' These have no JsonProperty, so their keys are the property names.
        ''' </summary>
        Public Property LastName As String
        Public Property FirstName As String
        Public Property MiddleName As String
        Public Property CreditorName As String
        <JsonProperty("правоГолоса")>
        Public Property CanVote As Boolean
        <JsonProperty("зарегистрирован")>
        Public Property IsRegistred As Boolean
        Public Property IsChecked As Boolean
    End Class

End Namespace
