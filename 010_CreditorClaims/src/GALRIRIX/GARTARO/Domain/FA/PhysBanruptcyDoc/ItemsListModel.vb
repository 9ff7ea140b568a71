Namespace GALRIRIX.GARTARO.Domain.FA.PhysBanruptcyDoc
''' <summary>An object of the estate (property, receivable, inventory item) for the financial analysis page: name, group, prices, quantity, pledge and exclusion.</summary>
Public Class ItemsListModel
    Public Property Name As String
    Public Property Gname As String
    Public Property Mortagee As Boolean
    Public Property Exclude As Boolean
    Public Property PricePermanent As Double
    Public Property PriceEstimation As Double
    Public Property PriceBalance As Double
    Public Property Quantity As Double
    Public Property Valuta As String
End Class
End Namespace
