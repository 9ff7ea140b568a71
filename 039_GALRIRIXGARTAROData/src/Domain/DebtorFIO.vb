Namespace GALRIRIX.GARTARO.Domain.Debtor

    ''' <summary>
    ''' A debtor's surname, first name and patronymic; the list of former names
    ''' (Deptor.previous_fio_list) holds these as JSON. Two names are equal when all three parts are.
    ''' </summary>
    Public Class DebtorFIO
        Public Property Lastname As String
        Public Property Firstname As String
        Public Property Middlename As String

        ''' <summary>"Surname First-name Patronymic", without the empty parts.</summary>
        Public Overrides Function ToString() As String
            Return String.Join(" ", {Lastname, Firstname, Middlename}.Where(Function(part) Not String.IsNullOrWhiteSpace(part)).Select(Function(part) part.Trim()))
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim other = TryCast(obj, DebtorFIO)
            Return other IsNot Nothing AndAlso ToString() = other.ToString()
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return ToString().GetHashCode()
        End Function
    End Class

End Namespace
