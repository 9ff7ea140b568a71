Namespace GALRIRIX.GARTARO.Domain.Deals
''' <summary>The debtor's deals as the deals page saves them (ManagerProcedure.deal_json).</summary>
Public Class BankrupsyModel
    Public Property Сделки As New List(Of Сделки)
End Class
End Namespace
