Imports GALRIRIX.Common.DataMap

Namespace GARTARO.Domain
    ''' <summary>The category an object of the estate is offered under for bidding (ItemList.category_id).</summary>
    Public Enum BiddingItemCategories
        <CodeAndDescription("0", "Не определена")> Undefined = 0
        <CodeAndDescription("1", "Недвижимость")> RealEstate = 1
        <CodeAndDescription("2", "Транспорт")> Transport = 2
        <CodeAndDescription("3", "Оборудование")> Equipment = 3
        <CodeAndDescription("4", "Дебиторская задолженность")> Receivables = 4
        <CodeAndDescription("5", "Ценные бумаги и доли")> Securities = 5
        <CodeAndDescription("6", "Прочее")> Other = 6
    End Enum
End Namespace
