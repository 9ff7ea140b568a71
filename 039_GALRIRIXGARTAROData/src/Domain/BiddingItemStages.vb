Imports GALRIRIX.Common.DataMap

Namespace GARTARO.Domain
    ''' <summary>How far an object of the estate is on its way to bidding (ItemList.bidding_stage_id; ItemListBO.GetBiddingStageByItemState).</summary>
    Public Enum BiddingItemStages
        <CodeAndDescription("0", "Не определена")> Undefined = 0
        <CodeAndDescription("1", "Подготовка к торгам")> Preparation = 1
        <CodeAndDescription("2", "Выявлено, не на балансе")> NotOnBalance = 2
        <CodeAndDescription("3", "Отсутствует в наличии")> NotAvailable = 3
        <CodeAndDescription("4", "Продано")> Sold = 4
        <CodeAndDescription("5", "Исключено из конкурсной массы")> Excluded = 5
        <CodeAndDescription("6", "Списано")> WrittenOff = 6
    End Enum
End Namespace
