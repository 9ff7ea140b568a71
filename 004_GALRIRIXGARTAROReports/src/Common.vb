' Declares report elements for the manager's name, contact, passport, SRO, insurance and address
' data, and for a citizen's addresses, passport and bank account. Most fields are Attributes whose
' GARTAROAttribute gives a numeric parameter id, a field name and a placeholder, while Action
' attributes give the labels shown for them. Classes built on shared bases (EInsurance,
' GARTAROAddress, EDeptorAddress, EPhysicalAccount) instead assign ids through the Tag of
' inherited attributes in their constructors. EManager appends its five sub-elements when it is
' constructed. It reports their ids together with its own through ParamIdentities.
Imports System.Data.OleDb

Imports GALRIRIX.ReportLib
Imports GALRIRIX.ReportLib.OfficeAddin

''' <summary>
''' Manager passport fields. The numbers in the GARTAROAttribute declarations must match
''' _ParamIdentities, which EManager merges into its own list.
''' </summary>
<Action("Паспортные данные", "Паспорт")> _
Public Class EManagerPassport
    Inherits GARTAROElement
    ' Паспортные данные

    <Action("Серия")> _
    <GARTAROAttribute(63, "Серия", "____")> _
    Protected passportSeries As Attribute

    <Action("Номер")> _
    <GARTAROAttribute(64, "Номер", "________")> _
    Protected passportNumber As Attribute

    <Action("Выдан")> _
    <GARTAROAttribute(65, "Выдан", "________________")> _
    Protected passportGiven As Attribute

    Protected Friend Shared _ParamIdentities As Long() = _
        New Long() {63, 64, 65}

    ''' <summary>
    ''' Shares the element name "Паспорт" with EPhysicalPassport, but uses ids 63 to 65 where that
    ''' class uses 555 to 560.
    ''' </summary>
    Public Sub New()
        MyBase.New("Паспорт", ReportLib.ElementKind.Unknown, "Паспортные данные АУ")
    End Sub

End Class

''' <summary>
''' SRO membership block. The fields are declared in the same order as the id list below, with 622
''' between 286 and 287.
''' </summary>
<Action("Сведения о членстве в СРО", "Сро")> _
Public Class EManagerSRO
    Inherits GARTAROElement

    ' Сведения о членстве АУ в СРО
    <Action("Наименование")> _
    <GARTAROAttribute(286, "Наименование", "________")> _
    Protected fullName As Attribute
    ' Сокращенное наименование/полное в р.п.
    <Action("Сокращенное наименование/полное в р.п.")> _
    <GARTAROAttribute(622, "Сокр_наименование", "________")> _
    Protected shortName As Attribute
    ' Адрес
    <Action("Адрес")> _
    <GARTAROAttribute(287, "Адрес", "________")> _
    Protected address As Attribute
    ' Регистрационные сведения
    <Action("Регистрационные сведения")> _
    <GARTAROAttribute(288, "Регистрационные_сведения", "________________")> _
    Protected requisities As Attribute
    ' ИНН
    <Action("ИНН")> _
    <GARTAROAttribute(517, "ИНН", "________")> _
    Protected inn As Attribute
    ' ОГРН
    <Action("ОГРН")> _
    <GARTAROAttribute(518, "ОГРН", "________")> _
    Protected ogrn As Attribute

    ''' <summary>
    ''' Same numbers as the GARTAROAttribute declarations above; keep both in step when adding a
    ''' field.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = _
        New Long() {286, 622, 287, 288, 517, 518}

    Public Sub New()
        MyBase.New("Сро", ReportLib.ElementKind.Unknown, "Сведения о членстве АУ в СРО")
    End Sub

End Class

''' <summary>
''' Declares no fields of its own: insurer and requisities come from EInsurance. The constructor
''' tags them with 76 and 77, the same two ids listed in _ParamIdentities.
''' </summary>
<Action("Договор страхования", "Страховка")> _
Public Class EManagerInsurance
    Inherits EInsurance
    ' Договор страхования ответственности АУ

    Protected Friend Shared _ParamIdentities As Long() = _
        New Long() {76, 77}

    Public Sub New()
        MyBase.New("Страховка", ReportLib.ElementKind.Unknown, "Договор страхования ответственности АУ")
        Me.insurer.Tag = 76
        Me.requisities.Tag = 77
    End Sub
End Class


<Action("Юридический адрес", "Юр_адрес")> _
Public Class EManagerRegAddress
    Inherits GARTAROAddress

    ' Юридический адрес АУ

    Protected Friend Shared _ParamIdentities As Long() = _
        New Long() {47, 48, 49, 562}

    Public Sub New()
        MyBase.New("Юр_адрес", ReportLib.ElementKind.Unknown, "Юридический адрес АУ")
        Me.zipCode.Tag = 49
        Me.city.Tag = 48
        Me.line.Tag = 47
        Me.province.Tag = 562
        InitFullAddress()
    End Sub
End Class


<Action("Домашний адрес", "Дом_адрес")> _
Public Class EManagerHomeAddress
    Inherits GARTAROAddress

    ' Домашний адрес АУ

    Protected Friend Shared _ParamIdentities As Long() = _
        New Long() {405, 406, 407, 408}

    ''' <summary>
    ''' Same pattern as the registered address, with ids 405 for zip, 406 for province, 407 for city
    ''' and 408 for line.
    ''' </summary>
    Public Sub New()
        MyBase.New("Дом_адрес", ReportLib.ElementKind.Unknown, "Домашний адрес АУ")
        Me.zipCode.Tag = 405
        Me.city.Tag = 407
        Me.line.Tag = 408
        Me.province.Tag = 406
        InitFullAddress()
    End Sub
End Class


<Action("Управляющий", "Управляющий")> _
Public Class EManager
    Inherits GARTAROElement


    ' Фамилия
    <Action("Фамилия")> _
    <GARTAROAttribute(401, "Фамилия", "________")> _
    Protected lastName As Attribute

    ' Имя
    <Action("Имя")> _
    <GARTAROAttribute(402, "Имя", "________")> _
    Protected firstName As Attribute

    ' Отчество
    <Action("Отчество")> _
    <GARTAROAttribute(403, "Отчество", "________")> _
    Protected middleName As Attribute


    ' ФИО
    <Action("ФИО")> _
    <GARTAROAttribute(45, "ФИО", "________________________")> _
    Protected fullName As Attribute

    ' И.О. Фамилия
    <Action("И.О. Фамилия")> _
    <GARTAROAttribute(39, "ИО_Фамилия", "____________")> _
    Protected shortName As Attribute

    ' ФИО (род. пад.)
    <Action("ФИО (род. пад.)")> _
    <GARTAROAttribute(497, "ФИО.Род", "____________")> _
    Protected nameRodPad As Attribute

    ' ФИО (дат. пад.)
    <Action("ФИО (дат. пад.)")> _
    <GARTAROAttribute(577, "ФИО.Дат", "____________")> _
    Protected nameDatPad As Attribute

    ' ФИО (твор. пад.)
    <Action("ФИО (твор. пад.)")> _
    <GARTAROAttribute(578, "ФИО.Твор", "____________")> _
    Protected nameTvorPad As Attribute


    ' ИНН
    <Action("ИНН", True)> _
    <GARTAROAttribute(404, "ИНН", "________________")> _
    Protected inn As Attribute

    ' СНИЛС
    <Action("СНИЛС")> _
    <GARTAROAttribute(516, "СНИЛС", "________________")> _
    Protected snils As Attribute

    Protected _passport As EManagerPassport = Nothing
    ' Паспортные данные
    <Action("Sep1", "Sep1", ActionTypes.Separator)> Private _Sep1 = Nothing


    Protected _regAddress As EManagerRegAddress = Nothing
    Protected _homeAddress As EManagerHomeAddress = Nothing

    ' Рабочий адрес
    <Action("Рабочий адрес")> _
    <GARTAROAttribute(4, "Раб_Адрес", "________________")> _
    Protected workAddress As Attribute

    ' Почтовый адрес
    <Action("Почтовый адрес")> _
    <GARTAROAttribute(78, "Почт_Адрес", "________________")> _
    Protected postAddress As Attribute

    ' Факс
    <Action("Факс", True)> _
    <GARTAROAttribute(32, "Факс", "________")> _
    Protected fax As Attribute

    ' Телефон
    <Action("Телефон")> _
    <GARTAROAttribute(44, "Телефон", "________")> _
    Protected phone As Attribute

    ' Сотовый телефон
    <Action("Сотовый телефон")> _
    <GARTAROAttribute(229, "Сотовый", "________")> _
    Protected celphone As Attribute

    ' Электронная почта
    <Action("Электронная почта")> _
    <GARTAROAttribute(537, "Эл_почта", "________")> _
    Protected email As Attribute

    ' Контактные данные
    <Action("Контактные данные")> _
    <GARTAROAttribute(621, "Контактные_данные", "")> _
    Protected contactDetails As Attribute

    <Action("Sep2", "Sep2", ActionTypes.Separator)> Private _Sep2 = Nothing

    Protected _sro As EManagerSRO = Nothing
    Protected _insurance As EManagerInsurance = Nothing

    ' Свидетельство о подготовке
    <Action("Свидетельство о подготовке")> _
    <GARTAROAttribute(75, "Подготовка", "____________")> _
    Protected texam As Attribute

    ''' <summary>
    ''' Lists each of the 18 GARTAROAttribute ids declared directly in EManager exactly once, so a
    ''' new field of its own needs its id added here too. Unlike the child lists it is not Friend,
    ''' since only this class reads it.
    ''' </summary>
    Protected Shared _ParamIdentities As Long() = _
        New Long() {45, 39, _
                    401, 402, 403, 404, 516, _
                    4, 78, 32, 44, 229, 75, 537, 621, _
                    497, 577, 578}


    ''' <summary>
    ''' Built anew on every read. It holds the own ids, then the passport, SRO, insurance,
    ''' registered address and home address ids, in the same order the constructor appends the
    ''' children. That gives 18 + 3 + 6 + 2 + 4 + 4 = 37 ids, and no id appears in two of these
    ''' lists. ToArray with GetType(Long) returns an Array that is converted to Long() on return.
    ''' </summary>
    Public Overrides ReadOnly Property ParamIdentities() As Long()
        Get
            Dim list As New ArrayList
            list.AddRange(_ParamIdentities)
            list.AddRange(EManagerPassport._ParamIdentities)
            list.AddRange(EManagerSRO._ParamIdentities)
            list.AddRange(EManagerInsurance._ParamIdentities)
            list.AddRange(EManagerRegAddress._ParamIdentities)
            list.AddRange(EManagerHomeAddress._ParamIdentities)
            Return list.ToArray(GetType(Long))
        End Get
    End Property

    ''' <summary>
    ''' The children are created with the manager, so every EManager has the five sub-elements whose
    ''' ids ParamIdentities includes.
    ''' </summary>
    Public Sub New()
        MyBase.New("Управляющий", ReportLib.ElementKind.Unknown, "Арбитражный управляющий")
        Me.AppendChild(New EManagerPassport())
        Me.AppendChild(New EManagerSRO())
        Me.AppendChild(New EManagerInsurance())
        Me.AppendChild(New EManagerRegAddress())
        Me.AppendChild(New EManagerHomeAddress())
    End Sub
End Class


<Action("Адрес регистрации", "Рег_адрес")> _
Public Class EPhysicalRegAddress
    Inherits EDeptorAddress


    Public Sub New()
        MyBase.New("Рег_адрес", ReportLib.ElementKind.Unknown, "Адрес регистрации гражданина")
        ' All four Tags are set to 0 rather than to parameter ids; the values come from the debtor
        ' columns named in _Eval.
        Me.zipCode.Tag = 0
        Me.province.Tag = 0
        Me.city.Tag = 0
        Me.line.Tag = 0
        InitFullAddress()
    End Sub

    ''' <summary>
    ''' Replaces the base evaluation with one EvalAddress call per context column: post_index,
    ''' region1, city and a_address. These are the same columns EBalance joins into its address.
    ''' </summary>
    Protected Overrides Sub _Eval(ByVal context As Object)
        EvalAddress(context, "post_index")
        EvalAddress(context, "region1")
        EvalAddress(context, "city")
        EvalAddress(context, "a_address")
    End Sub
End Class

<Action("Адрес фактический", "Факт_адрес")> _
Public Class EPhysicalActualAddress
    Inherits EDeptorAddress

    ''' <summary>
    ''' Only city, line and province get ids (306, 307 and 305). zipCode keeps the Tag set by the
    ''' base, and no InitFullAddress call follows here, unlike in the other address classes.
    ''' </summary>
    Public Sub New()
        MyBase.New("Факт_адрес", ReportLib.ElementKind.Unknown, "Фактический адрес гражданина")
        Me.city.Tag = 306
        Me.line.Tag = 307
        Me.province.Tag = 305
    End Sub

    ''' <summary>
    ''' Reads the second set of address columns, each with the suffix 2 (for example region2 rather
    ''' than region1), from the same context as the registration address.
    ''' </summary>
    Protected Overrides Sub _Eval(ByVal context As Object)
        EvalAddress(context, "post_index2")
        EvalAddress(context, "region2")
        EvalAddress(context, "city2")
        EvalAddress(context, "a_address2")
    End Sub

End Class

''' <summary>
''' The citizen's passport adds place and date of birth. The id list puts 558 before 560, although
''' dateBirth is declared after placeBirth.
''' </summary>
<Action("Паспортные данные", "Паспорт")> _
Public Class EPhysicalPassport
    Inherits GARTAROElement
    <GARTAROAttribute(555, "Серия", "____")> _
    <Action("Серия")> _
    Protected passportSeries As Attribute

    <GARTAROAttribute(556, "Номер", "________")> _
    <Action("Номер")> _
    Protected passportNumber As Attribute

    <GARTAROAttribute(557, "Выдан", "________________")> _
    <Action("Выдан")> _
    Protected passportGiven As Attribute

    <Action("Место рождения")> _
    <GARTAROAttribute(560, "Место_рождения", "________________")> _
    Protected placeBirth As Attribute

    <Action("Дата рождения")> _
    <GARTAROAttribute(558, "Дата_рождения", "________________")> _
    Protected dateBirth As Attribute


    Protected Friend Shared _paramIdentities As Long() = _
                        New Long() {555, 556, 557, 558, 560}

    Public Sub New()
        MyBase.New("Паспорт", ReportLib.ElementKind.Unknown, "Паспортные данные гражданина")
    End Sub
End Class
''' <summary>
''' Base for a citizen's bank accounts. Every field is declared with id 0, so a subclass must set
''' each attribute's Tag to a parameter id in its constructor, as EPhysicalPrimaryAccount does.
''' </summary>
Public MustInherit Class EPhysicalAccount
    Inherits GARTAROElement

    ' Номер
    <Action("Номер")> _
    <GARTAROAttribute(0, "Номер", "________________")> _
    Protected rs As Attribute

    ' Наименование банка
    <Action("Наименование банка")> _
    <GARTAROAttribute(0, "Банк", "________________")> _
    Protected bankName As Attribute

    ' Дата закрытия
    <Action("Дата закрытия")> _
    <GARTAROAttribute(0, "Дата_закрытия", "________________")> _
    Protected closeDate As Attribute

    ' КС банка
    <Action("КС банка")> _
    <GARTAROAttribute(0, "КС_банка", "________________")> _
    Protected ks As Attribute

    ' БИК банка
    <Action("БИК банка")> _
    <GARTAROAttribute(0, "БИК_банка", "________________")> _
    Protected bik As Attribute

    ' ИНН банка
    <Action("ИНН банка")> _
    <GARTAROAttribute(0, "ИНН_банка", "________________")> _
    Protected inn As Attribute

    ' КПП банка
    <Action("КПП банка")> _
    <GARTAROAttribute(0, "КПП_банка", "________________")> _
    Protected kpp As Attribute

    ' ОГРН банка
    <Action("ОГРН банка")> _
    <GARTAROAttribute(0, "ОГРН_банка", "________________")> _
    Protected ogrn As Attribute

    ' Адрес банка
    <Action("Адрес банка", True)> _
    <GARTAROAttribute(0, "Адрес_банка", "________________")> _
    Protected bankAddress As Attribute


    ''' <summary>
    ''' Only forwards the name, kind and description; the class is MustInherit, so each account
    ''' subclass chooses its own element name.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal kind As ReportLib.ElementKind, ByVal desc As String)
        MyBase.New(name, kind, desc)
    End Sub
End Class

<Action("Основной расчетный счет", "Счета.Основной")> _
Public Class EPhysicalPrimaryAccount
    Inherits EPhysicalAccount

    Protected Friend Shared _ParamIdentities As Long() = _
                        New Long() {37, 14, 35, 55, 56, 546, 417, 418}

    ''' <summary>
    ''' Tags eight of the nine inherited fields with the eight ids in _ParamIdentities. closeDate
    ''' gets no Tag, and no id for it appears in the list.
    ''' </summary>
    Public Sub New()
        MyBase.New("Счета.Основной", ReportLib.ElementKind.Unknown, "Основной расчетный счет")
        Me.rs.Tag = 37
        Me.bankName.Tag = 14
        Me.bankAddress.Tag = 35
        Me.ks.Tag = 55
        Me.bik.Tag = 56
        Me.ogrn.Tag = 546
        Me.inn.Tag = 417
        Me.kpp.Tag = 418
    End Sub
End Class
