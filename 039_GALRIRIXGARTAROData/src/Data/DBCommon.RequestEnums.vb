Imports GALRIRIX.Common.DataMap

Namespace GALRIRIX.GARTARO.Data

    ''' <summary>
    ''' The state of an analytics request (AnalyticsQuery.status); the code is the stored number,
    ''' read back with CodeAndDescriptionAttribute.GetValueByCode/GetDescriptionByCode.
    ''' 2 is not ready yet and 3 found nothing (AnalyticsController.OpenAnalyticsQuery).
    ''' </summary>
    Public Enum StatusRequest
        <CodeAndDescription("0", "Ожидает отправки")> Waiting = 0
        <CodeAndDescription("1", "Выполнен")> CompletedSuccessfully = 1
        <CodeAndDescription("2", "Выполняется")> Processing = 2
        <CodeAndDescription("3", "Не найдено")> NotFound = 3
    End Enum

    ''' <summary>
    ''' The kind of an analytics request (AnalyticsQuery.type): the code the analytics service
    ''' takes as its type parameter, and the name shown in the lists and file names.
    ''' </summary>
    Public Enum TypeRequest
        <CodeAndDescription("company", "Юридическое лицо")> Company = 0
        <CodeAndDescription("entrepreneur", "Индивидуальный предприниматель")> Entrepreneur = 1
        <CodeAndDescription("person", "Физическое лицо")> Person = 2
    End Enum

End Namespace
