Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Model.Assembly

Namespace CreditorClaims
''' <summary>
''' Finds the meeting participant of a contact, for the vote flags of the meeting documents: by the
''' contact's id, or (for a participant entered as a copy of the contact) also by its full name.
''' </summary>
Public Class ContactMatcher
    Public Property Contact As ContactDS.ContactRow

    ''' <summary>Starts from the contact of the previous matcher, if any.</summary>
    Public Sub New(ByVal previous As ContactMatcher)
        If previous IsNot Nothing Then Contact = previous.Contact
    End Sub

    Public Function MatchesParticipant(ByVal participant As AssemblyParticipant) As Boolean
        Return participant.ID = Contact.contact_id
    End Function

    Public Function MatchesParticipantCopy(ByVal participant As AssemblyParticipant) As Boolean
        Return MatchesParticipant(participant) OrElse String.Equals(participant.Name, Contact.ContactFullName, StringComparison.OrdinalIgnoreCase)
    End Function
End Class
End Namespace
