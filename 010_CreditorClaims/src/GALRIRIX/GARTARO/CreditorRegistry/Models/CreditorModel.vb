' Defines the creditor data shapes that Newtonsoft.Json reads and writes under the property names
' given in the attributes. An abstract base holds the fields shared by legal entities and
' individuals. Each subclass constructor sets Тип to "company" or "natural", and IsPhysical reads
' it. ViewName gives each kind its display name, and computed properties carry JsonIgnore so they
' are never serialized. Passport, bank, manager and address classes just hold fields; every nested
' object except the two addresses is created with its owner.
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.Domain.Address
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace GALRIRIX.GARTARO.CreditorRegistry.Models
    Public MustInherit Class Кредитор
        ''' <summary>
        ''' Nullable, so the field stays Nothing until set rather than holding an empty Guid.
        ''' </summary>
        <JsonProperty("ContactId")>
        Public ContactId As Guid?
        <JsonProperty("Тип")>
        Public Тип As String = String.Empty
        <JsonProperty("ИНН")>
        Public ИНН As String = String.Empty
        <JsonProperty("ОГРН")>
        Public ОГРН As String = String.Empty
        <JsonProperty("Контактные_телефоны")>
        Public КонтактныеТелефоны As String = String.Empty
        <JsonProperty("Банковские_атрибуты")>
        Public БанковскиеАтрибуты As New БанкКредитора()
        <JsonProperty("Адрес")>
        Public Адрес As New АдресКредитора()
        <JsonIgnore>
        Public ReadOnly Property IsPhysical As Boolean
            Get
                ' Exact, case-sensitive comparison; any other Тип, including "company", gives
                ' False.
                Return Тип = "natural"
            End Get
        End Property
        <JsonIgnore>
        Public Overridable Readonly Property ViewName() As String
            Get
                ' Base value, which each subclass overrides.
                Return String.Empty
            End Get
        End Property
    End Class

    Public Class КредиторЮЛ
        Inherits Кредитор
        <JsonProperty("Наименование")>
        Public Наименование As String = String.Empty
        <JsonProperty("Сокращенное_наименование")>
        Public СокращенноеНаименование As String = String.Empty
        <JsonProperty("Руководитель")>
        Public Руководитель As New РуководительКредитора()

        Public Sub New()
            MyBase.New()
            Тип = "company"
        End Sub

        <JsonIgnore>
        Public Overrides ReadOnly Property ViewName() As String
            Get
                ' Tries the short name first, then the full name, then empty: with an empty short
                ' name and full name "X", the result is "X".
                If String.IsNullOrEmpty(СокращенноеНаименование) Then
                    If String.IsNullOrEmpty(Наименование) Then
                        Return String.Empty
                    Else
                        Return Наименование
                    End If
                Else
                    Return СокращенноеНаименование
                End If
            End Get
        End Property

    End Class

    Public Class КредиторФЛ
        Inherits Кредитор
        <JsonProperty("Фамилия")>
        Public Фамилия As String = String.Empty
        <JsonProperty("Имя")>
        Public Имя As String = String.Empty
        <JsonProperty("Отчество")>
        Public Отчество As String = String.Empty
        <JsonProperty("Паспорт")>
        Public Паспорт As New ПаспортКредитора
        ''' <summary>
        ''' Evaluated for each new instance by looking up the passport category key through the
        ''' mapper, so it starts with whatever value the mapper returns for that key.
        ''' </summary>
        <JsonProperty("Тип_Документа_ФизЛица")>
        Public ТипДокументаФизЛица As String = CreditorClaims.CreditorContactMapper.PassportValueByKey(BO.AccountCategoryBO.PassportID)

        Public Sub New()
            MyBase.New()
            Тип = "natural"
        End Sub

        <JsonIgnore>
        Public ReadOnly Property FullName() As String
            Get
                ' The surname always comes first; name and patronymic each get a leading space and
                ' are added only when non-empty. So surname "A", name "B" and an empty patronymic
                ' give "A B".
                Return Фамилия.ToString() & IIf(Not String.IsNullOrEmpty(Имя.ToString()), " " & Имя.ToString(), String.Empty).ToString() & IIf(Not String.IsNullOrEmpty(Отчество.ToString()), " " & Отчество.ToString(), String.Empty).ToString()
            End Get
        End Property

        <JsonIgnore>
        Public Overrides ReadOnly Property ViewName() As String
            Get
                Return FullName
            End Get
        End Property
    End Class

    Public Class ПаспортКредитора
        <JsonProperty("Серия")>
        Public Серия As String = String.Empty
        <JsonProperty("Номер")>
        Public Номер As String = String.Empty
        <JsonProperty("Дата_выдачи")>
        Public ДатаВыдачи As String = String.Empty
        <JsonProperty("Кем_выдан")>
        Public КемВыдан As New КемВыданПаспорт()
    End Class

    Public Class КемВыданПаспорт
        <JsonProperty("текст")>
        Public Текст As String = String.Empty
    End Class

    Public Class БанкКредитора
        ''' <summary>
        ''' True on a new instance; the free-text field below sits beside the structured account and
        ''' bank fields.
        ''' </summary>
        <JsonProperty("Структурировано")>
        Public Структурировано As Boolean = True
        <JsonProperty("Расчётный_счёт")>
        Public РасчётныйСчёт As String = String.Empty
        <JsonProperty("Банк")>
        Public Банк As New РеквизитыБанка
        <JsonProperty("текст")>
        Public Текст As String = String.Empty
    End Class

    Public Class РеквизитыБанка
        <JsonProperty("Наименование")>
        Public Наименование As String = String.Empty
        <JsonProperty("Отделение")>
        Public Отделение As String = String.Empty
        <JsonProperty("БИК")>
        Public БИК As String = String.Empty
        <JsonProperty("Корреспондентский_счёт")>
        Public КорреспондентскийСчёт As String = String.Empty
    End Class

    Public Class РуководительКредитора
        <JsonProperty("Фамилия")>
        Public Фамилия As String = String.Empty
        <JsonProperty("Имя")>
        Public Имя As String = String.Empty
        <JsonProperty("Отчество")>
        Public Отчество As String = String.Empty

        <JsonIgnore>
        Public ReadOnly Property FullName() As String
            Get
                ' Same joining rule as the individual creditor's FullName.
                Return Фамилия.ToString() & IIf(Not String.IsNullOrEmpty(Имя.ToString()), " " & Имя.ToString(), String.Empty).ToString() & IIf(Not String.IsNullOrEmpty(Отчество.ToString()), " " & Отчество.ToString(), String.Empty).ToString()
            End Get
        End Property
    End Class

    Public Class АдресКредитора
        ''' <summary>
        ''' Unlike the other nested objects, both addresses start as Nothing, so they must be set or
        ''' checked before use.
        ''' </summary>
        <JsonProperty("Фактический")>
        Public Фактический As Address
        <JsonProperty("Почтовый")>
        Public Почтовый As Address

    End Class
End Namespace
