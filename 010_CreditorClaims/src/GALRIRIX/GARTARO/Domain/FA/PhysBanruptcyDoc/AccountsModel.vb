Namespace GALRIRIX.GARTARO.Domain.FA.PhysBanruptcyDoc
''' <summary>An account of the debtor for the financial analysis page: its name, balance and operations each way.</summary>
Public Class AccountsModel
    Public Property AccountName As String
    Public Property Balance As Decimal
    Public Property Income As List(Of Transaction)
    Public Property Outcome As List(Of Transaction)
End Class
End Namespace
