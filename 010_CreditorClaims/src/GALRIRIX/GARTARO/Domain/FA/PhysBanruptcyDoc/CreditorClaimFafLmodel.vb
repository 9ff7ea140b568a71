Namespace GALRIRIX.GARTARO.Domain.FA.PhysBanruptcyDoc
''' <summary>A claim of the register (claims of one group joined) for the financial analysis page: creditor, sums, part and queue, grounds and the payments.</summary>
Public Class CreditorClaimFafLmodel
    Public Property CreditorId As Guid
    Public Property ClaimName As String
    Public Property ClaimSum As Decimal
    Public Property SumPaid As Decimal
    Public Property Part As Integer
    Public Property Queue As Integer
    Public Property Reason As String
    Public Property Claim As String
    Public Property Commitment As String
    Public Property ClaimHistory As List(Of ClaimHistoryFAFLModel)
End Class
End Namespace
