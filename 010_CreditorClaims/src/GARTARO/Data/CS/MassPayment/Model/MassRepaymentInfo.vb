Namespace GARTARO.Data.CS.MassPayment.Model
''' <summary>The repayments decided on the mass repayment page: their date and the sum for each claim.</summary>
Public Class MassRepaymentInfo
    Public Property RepaymentDate As DateTime
    Public Property Payments As New List(Of MassRepaymentPayment)
End Class
End Namespace
