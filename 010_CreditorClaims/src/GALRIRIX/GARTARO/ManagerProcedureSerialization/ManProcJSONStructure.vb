Namespace GALRIRIX.GARTARO.ManagerProcedureSerialization
    ''' <summary>
    ''' Класс описывающий заявителя
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ManProcDebtor
        ''' <summary>
        ''' Полное наименование
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("title")>
        Public Property Title As String

        ''' <summary>
        ''' Сокращенное наименование
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("shortTitle")>
        Public Property ShortTitle As String

        ''' <summary>
        ''' Уникальный идентификатор заявителя
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("debtorId")>
        Public Property DebtorId As Guid
    End Class

    ''' <summary>
    ''' Класс описывающий контакт
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ManProcContact
        ''' <summary>
        ''' Наименование контакта
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("title")>
        Public Title As String = String.Empty

        ''' <summary>
        ''' Идентификатор контакта
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("contactId")>
        Public ContactId As Guid

        ''' <summary>
        ''' Тип контакта
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("contactType")>
        Public ContactType As String = String.Empty

        ''' <summary>
        ''' Сокращенное наименование контакта (только для юр. лиц)
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("shortName")>
        Public ShortName As String = String.Empty

        ''' <summary>
        ''' ИНН
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("inn")>
        Public INN As String = String.Empty

        ''' <summary>
        ''' ОГРН
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("ogrn")>
        Public OGRN As String = String.Empty

        ''' <summary>
        ''' КПП
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("kpp")>
        Public KPP As String = String.Empty

        ''' <summary>
        ''' БИК
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("bik")>
        Public BIK As String = String.Empty

        ''' <summary>
        ''' Корреспондентский счет
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("korrscher")>
        Public Korrschet As String = String.Empty

        ''' <summary>
        ''' Юридический адрес
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("address")>
        Public Address As String = String.Empty

        ''' <summary>
        ''' Фактический адрес
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("addressf")>
        Public Addressf As String = String.Empty

        ''' <summary>
        ''' Телефон, e-mail
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("phone")>
        Public Phone As String = String.Empty

        ''' <summary>
        ''' ФИО руководителя (только для юр. лиц)
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("director")>
        Public Director As String = String.Empty

    End Class

    ''' <summary>
    ''' Holds the basis taken from an ordinary court document, sent under the key assignFoundation
    ''' of ManProcMoveProcedure. The fields have no initializers, so a key missing from the JSON
    ''' leaves the dates as Nothing and AsBeginFoundation as False. The dates stay strings, and
    ''' Newtonsoft.Json neither converts nor checks them, so their format is whatever the page
    ''' writes.
    ''' </summary>
    Public Class ManProcAssingFoundationDoc
        ''' <summary>
        ''' Обоснование в виде причин начала процедуры
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("asBeginFoundation")>
        Public AsBeginFoundation As Boolean
        ''' <summary>
        ''' Дата документа
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("docDate")>
        Public DocDate As String
        ''' <summary>
        ''' разрешающая дата
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("resoluteDate")>
        Public ResoluteDate As String

    End Class

    ''' <summary>
    ''' Класс описывающий обоснование начала дела
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ManProcBeginFoundationDoc
        ''' <summary>
        ''' TRUE-Определение, FALSE-Решение
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("isDefinition")>
        Public IsDefinition As Boolean
        ''' <summary>
        ''' Дата подписания
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("docDate")>
        Public DocDate As String
        ''' <summary>
        ''' Разрешающая дата
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("resoluteDate")>
        Public ResoluteDate As String

    End Class
    ''' <summary>
    ''' Класс обозначающий позицию на вкладке "Сотрудники"
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ManProcTeamItem
        Inherits Object
        ''' <summary>
        ''' Идентификатор записи ManagerProcedureEmployee
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("id")>
        Public Id As Guid
        ''' <summary>
        ''' Дата заключения договора
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("dateOfConclusionOfTheContract")>
        Public DateOfConclusionOfTheContract As String
        ''' <summary>
        ''' Название контакта-сотрудника
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("contactName")>
        Public ContactName As String
        ''' <summary>
        ''' Выплаты
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("payment")>
        Public Payment As String
        ''' <summary>
        ''' Время окончания договора
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("endOfTheContract")>
        Public EndOfTheContract As String
        ''' <summary>
        ''' Действует ли контракт, если истек его срок действия
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("contractExtended")>
        Public ContractExtended As Boolean
    End Class

    ''' <summary>
    ''' Класс описывающий приостановку/прекращение дела
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ManProcMoveProcedure
        ''' <summary>
        ''' Текущий вид процедуры, прекращаемой или приостанавливаемой
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("currentProcedureType")>
        Public CurrentProcedureType As New ManProcProcedureType
        ''' <summary>
        '''  Вид процедуры, переход к которой происходит при процедуре
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("newProcedureType")>
        Public NewProcedureType As New ManProcProcedureType
        ''' <summary>
        ''' Обоснование из определения о начале дела
        '''  </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("beginFoundation")>
        Public BeginFoundation As ManProcBeginFoundationDoc = New ManProcBeginFoundationDoc
        ''' <summary>
        ''' Обоснование из обычного документа
        '''  </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("assignFoundation")>
        Public ManagerAssingFoundation As ManProcAssingFoundationDoc = New ManProcAssingFoundationDoc
        ''' <summary>
        ''' Дата судебного заседания
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("courtMeetingDate")>
        Public CourtMeetingDate As String

        ''' <summary>
        ''' Time of the court hearing, kept apart from CourtMeetingDate and never combined with it
        ''' here. Both are plain strings with no initializer, so one can arrive as Nothing while the
        ''' other is set. The page binds to the JSON key, not the field name: renaming the field is
        ''' harmless, but changing the key is not.
        ''' </summary>
        <Newtonsoft.Json.JsonProperty("courtMeetingTime")>
        Public CourtMeetingTime As String
        ''' <summary>
        ''' Дата завершения процедуры 
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("finishDate")>
        Public FinishDate As String

    End Class
    ''' <summary>
    ''' Класс обозначающий объект для страницы "Информация для публикации"
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ManProcPublishInfoTab
        ''' <summary>
        ''' The three fields below have no summary. A missing boolean key deserializes as False. The
        ''' properties further down start as empty strings and new objects. Newtonsoft.Json keeps
        ''' those values when a key is absent, but an explicit null in the JSON overwrites them with
        ''' Nothing. By default, NewsPaper and BeginFoundation are filled in place rather than
        ''' replaced.
        ''' </summary>
        <Newtonsoft.Json.JsonProperty("isEnterprise")>
        Public IsEnterprise As Boolean

        ''' <summary>
        ''' This is a plain string, unlike the ManProcProcedureType objects in ManProcMoveProcedure,
        ''' so the page has to send a JSON string here, and an object value makes deserialization
        ''' fail. It has no initializer, so a missing key leaves Nothing, not an empty string as in
        ''' the properties below.
        ''' </summary>
        <Newtonsoft.Json.JsonProperty("procedureType")>
        Public ProcedureType As String

        ''' <summary>
        ''' Flag sent with the tab data, False when the key is absent. Public fields and
        ''' auto-properties in this class are both bound through their JsonProperty keys, so a new
        ''' member can take either form as long as its key matches what the page sends.
        ''' </summary>
        <Newtonsoft.Json.JsonProperty("isDebug")>
        Public IsDebug As Boolean

        ''' <summary>
        ''' Название контакта необходимо для подстановки в Информацию для публикаций
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("newsPaper")>
        Public Property NewsPaper As ManProcContact = New ManProcContact
        ''' <summary>
        ''' Дата публикации в газете
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("newsPaperPublishDate")>
        Public Property NewsPaperPublishDate() As String = String.Empty
        ''' <summary>
        ''' Номер газеты, в которой произошла публикация
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("newsPaperNumber")>
        Public Property NewsPaperNumber() As String = String.Empty
        ''' <summary>
        ''' Номер сообщения в газете о начале процедуры
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("newsPaperMessageNumber")>
        Public Property NewsPaperMessageNumber() As String = String.Empty
        ''' <summary>
        ''' Дата публикации в Федресурсе
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("fedresursPublishDate")>
        Public Property FedresursPublishDate() As String = String.Empty
        ''' <summary>
        ''' Номер сообщения в Федресурсе о начале процедуры
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("fedresursMessageNumber")>
        Public Property FedresursMessageNumber() As String = String.Empty
        ''' <summary>
        ''' Обоснование в виде определения о начале процедуры
        '''  </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("beginFoundation")>
        Public Property BeginFoundation As ManProcBeginFoundationDoc = New ManProcBeginFoundationDoc
        ''' <summary>
        ''' Дата, до которой будут приниматься заявки на включение в реестр требования кредиторов
        ''' </summary>
        ''' <remarks></remarks>
        <Newtonsoft.Json.JsonProperty("creditorRegistryCloseDate")>
        Public Property CreditorRegistryCloseDate() As String = String.Empty
    End Class
End Namespace
