Namespace GARTARO.Data.CS.MassPayment.Model
''' <summary>The sum repaid on one claim of the registry.</summary>
Public Class MassRepaymentPayment
    Public Property ClaimId As Guid
    Public Property Sum As Decimal
End Class
End Namespace
