Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace GALRIRIX.GARTARO.Domain.CreditorMeetings

    ''' <summary>
    ''' A part of a meeting's JSON (AssemblyAdapter.Json, the meeting page's data). Only the fields the
    ''' program reads are properties; every other field is kept here, so a read and a write lose none.
    ''' </summary>
    Public MustInherit Class MeetingJsonObject

        <JsonExtensionData>
        Private _otherFields As IDictionary(Of String, JToken)

    End Class

End Namespace
