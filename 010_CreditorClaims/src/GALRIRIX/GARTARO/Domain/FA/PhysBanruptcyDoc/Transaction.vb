Namespace GALRIRIX.GARTARO.Domain.FA.PhysBanruptcyDoc
''' <summary>One operation on an account: its amount and category.</summary>
Public Class Transaction
    Public Property Amount As Decimal
    Public Property Category As String
End Class
End Namespace
