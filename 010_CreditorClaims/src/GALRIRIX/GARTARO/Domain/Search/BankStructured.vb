Namespace GALRIRIX.GARTARO.Domain.Search
    ''' <summary>Bank details in parts: the bank and the account held there.</summary>
    Public Class BankStructured
        Inherits BankRequisites
        Public Property Bank As Bank
        Public Property Account As String
    End Class
End Namespace
