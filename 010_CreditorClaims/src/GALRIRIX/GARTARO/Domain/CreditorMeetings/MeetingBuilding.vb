Imports Newtonsoft.Json

Namespace GALRIRIX.GARTARO.Domain.CreditorMeetings

    ''' <summary>The building object a meeting of shareholders is held for.</summary>
    Public Class MeetingBuilding
        Inherits MeetingJsonObject

        Public Property Id As Guid?
    End Class

End Namespace
