Namespace GALRIRIX.GARTARO.Domain.Deals
''' <summary>
''' A deal of the debtor as the deal analysis page keeps it (JSON): the other party, the contract
''' and what was handed over under it, each way.
''' </summary>
Public Class Сделки
    Public Property Контрагент As New КонтрагентСделки
    Public Property Договор As New ДоговорСделки
    Public Property Исполнение As New List(Of Исполнение)

    Public Class КонтрагентСделки
        Public Property Наименование As String
        Public Property Инн As String
        Public Property Адрес As String
    End Class

    ''' <summary>The contract; the date and the sum as the page wrote them.</summary>
    Public Class ДоговорСделки
        Public Property Название As String
        Public Property Номер As String
        Public Property Дата As String
        Public Property Сумма As String
    End Class
End Class
End Namespace
