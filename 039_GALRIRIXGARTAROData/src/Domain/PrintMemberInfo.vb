Namespace GALRIRIX.GARTARO.Domain.CreditorMeetings.Document

    ''' <summary>
    ''' A member of a creditors' meeting that documents (bulletins, envelopes) are printed for, as the
    ''' meeting page hands it over (JSON): the contact or representative, its name and address, and
    ''' its kind ("представитель", "Комитет кредиторов", else a creditor).
    ''' </summary>
    Public Class PrintMemberInfo

        Public Property Id As Guid
        Public Property FullName As String
        Public Property Address As String
        Public Property TypeName As String

    End Class

End Namespace
