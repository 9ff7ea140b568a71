Namespace GARTARO.Data.CS.MassPayment.Model
''' <summary>A claim of the registry still owed, as the mass repayment page lists it by creditor.</summary>
Public Class MassRepaymentClaim
    Public Property ClaimId As Guid
    Public Property CreditorName As String
    Public Property Queue As Integer
    Public Property Part As Integer
    Public Property ClaimSum As Decimal
    Public Property PaidSum As Decimal
    Public Property RestSum As Decimal
End Class
End Namespace
