Namespace GALRIRIX.GARTARO.Domain.CreditorMeetings.Member

    ''' <summary>A new representative of a creditor as the meeting page registers it: a CreditorRepresentative without its id.</summary>
    Public Class CreditorRepresentativeRegister
        Inherits MeetingJsonObject

        Public Property CreditorContactId As Guid

    End Class

End Namespace
