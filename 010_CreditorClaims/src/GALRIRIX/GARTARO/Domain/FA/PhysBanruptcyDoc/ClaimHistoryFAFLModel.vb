Namespace GALRIRIX.GARTARO.Domain.FA.PhysBanruptcyDoc
''' <summary>A payment on a claim: the sum and its date.</summary>
Public Class ClaimHistoryFAFLModel
    Public Property SumPaid As Decimal
    Public Property DateIn As String
End Class
End Namespace
