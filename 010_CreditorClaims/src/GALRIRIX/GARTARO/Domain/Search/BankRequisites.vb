Namespace GALRIRIX.GARTARO.Domain.Search
    ''' <summary>The bank details of a found contact: structured (BankStructured) or as one text (BankNonStructured).</summary>
    Public Class BankRequisites
    End Class
End Namespace
