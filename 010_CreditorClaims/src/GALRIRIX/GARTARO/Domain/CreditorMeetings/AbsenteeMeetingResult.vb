Imports Newtonsoft.Json

Namespace GALRIRIX.GARTARO.Domain.CreditorMeetings

    ''' <summary>The results of an absentee meeting, as the meeting page fills them; the program only moves them.</summary>
    Public Class AbsenteeMeetingResult
        Inherits MeetingJsonObject


    End Class

End Namespace
