' Holds one order's code and money amounts in public fields that any code can change, each set
' directly from the constructor arguments.
Namespace CreditorClaims
Public Class Order
    Public Code As String
    Public Total As Decimal
    Public Price As Decimal
    Public Discount As Decimal
    Public Tax As Decimal
    Public Rebate As Decimal

    ''' <summary>
    ''' Total is stored as passed and is not computed from price, discount, tax or rebate.
    ''' </summary>
    Public Sub New(orderCode As String, orderTotal As Decimal, unitPrice As Decimal, discountAmount As Decimal, taxAmount As Decimal, rebateAmount As Decimal)
        Me.Code = orderCode
        Total = orderTotal
        Me.Price = unitPrice
        Me.Discount = discountAmount
        Me.Tax = taxAmount
        Me.Rebate = rebateAmount
    End Sub
End Class
End Namespace
