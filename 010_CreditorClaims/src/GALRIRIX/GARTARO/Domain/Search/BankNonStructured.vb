Namespace GALRIRIX.GARTARO.Domain.Search
    ''' <summary>Bank details kept as one free text.</summary>
    Public Class BankNonStructured
        Inherits BankRequisites
        Public Property Text As String
    End Class
End Namespace
