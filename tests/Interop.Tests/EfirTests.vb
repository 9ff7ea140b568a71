Imports System.Collections.Generic
Imports GALRIRIX.GARTARO.Interop

''' <summary>The lot text of the trade message (Efir.GetLotInfo, as PostTradeMessage builds it).</summary>
Public Class EfirTests

    ''' <summary>A bidding whose trade start, application dates and platform are not set yet gets blanks in their place.</summary>
    <Fact>
    Public Sub BiddingWithoutDatesGetsBlanks()
        Dim lot As New Dictionary(Of String, Object) From {
            {"Наименование", "Станок"}, {"Начальная_цена", "1000"}, {"Размер_задатка", "10"}, {"Размер_задатка_ед", "%"},
            {"Шаг_аукциона", "5"}, {"Шаг_аукциона_ед", "%"}, {"Порядок_ознакомления", "по записи"}, {"Точный_адрес", ""}}
        Dim bidding As New Dictionary(Of String, Object) From {{"Лоты", New Object() {lot}}}

        Dim text = Efir.GetLotInfo(bidding, "", "г. Тверь")

        Assert.Contains("лот № 1: Станок, начальная цена продажи: 1000 руб.", text)
        Assert.Contains("Дата и время начала представления предложений о цене: __.__._____ в __:__", text)
        Assert.Contains("начало __.__._____ в __:__, окончание __.__._____ в __:__", text)
    End Sub

End Class
