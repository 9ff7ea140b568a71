Namespace GALRIRIX.GARTARO.Domain.Deals
''' <summary>
''' One performance under a deal: what kind of thing went over (money, real estate, vehicles,
''' securities, ...), which way (Приходящие: to the debtor), the sum and the thing's own fields.
''' </summary>
Public Class Исполнение
    Public Property Тип As String
    Public Property Приходящие As Boolean
    Public Property Сумма As String
    Public Property Дополнительные_поля As New ПоляИсполнения

    Public Class ПоляИсполнения
        Public Property Вид_имущества As String
        Public Property Наименование As String
        Public Property Краткое_наименование As String
        Public Property Площадь As String
        Public Property Адрес As String
        Public Property Кадастровый_номер As String
        Public Property Год_выпуска As String
        Public Property VIN As String
        Public Property Эмитент As String
        Public Property Количество As String
    End Class
End Class
End Namespace
