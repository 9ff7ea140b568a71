
Namespace GALRIRIX.GARTARO.Model.Assembly

    ''' <summary>A recipient of a meeting notification, as the meeting page and the controller hand it on.</summary>
    Public Class ModelMeetingParticipantForMeetingNotification

        Public Property наименованиеКредитора As String
        Public Property адресКредитора As String
        Public Property имеетПравоГолоса As Boolean
        Public Property являетсяСудом As Boolean
        Public Property судьяИмя As String
    End Class

End Namespace
