Imports Newtonsoft.Json

Namespace GALRIRIX.GARTARO.Domain.CreditorMeetings

    ''' <summary>A meeting or committee session as its JSON stores it (keys as AssemblyAdapter reads them).</summary>
    Public Class Meeting
        Inherits MeetingJsonObject

        <JsonProperty("idСобрания")>
        Public Property Id As Guid
        <JsonProperty("видСобрания")>
        Public Property MeetingKind As String
        <JsonProperty("вопросы")>
        Public Property Questions As MeetingQuestions
        <JsonProperty("участники")>
        Public Property Members As MeetingMembers
        Public Property NotifyMembers As MeetingNotifyMembers
        Public Property CommCreditorMembers As Member.CommCreditorMember()
        Public Property MeetingBuilding As MeetingBuilding
        ''' <summary>The results of an absentee meeting, kept apart in AssemblyAdapter.JsonParametersForAbsenteeAssembly.</summary>
        Public Property ViewResult As AbsenteeMeetingResult
    End Class

End Namespace
