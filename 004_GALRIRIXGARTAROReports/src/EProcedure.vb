' Describes the procedure element and its three children: court, publication and insurance. Each
' attribute field carries a GARTAROAttribute with a numeric identity, a name and a blank
' placeholder. Separator fields carry only Action metadata. The constructor appends the children,
' and ParamIdentities joins this element's own identities with the shared arrays of the three
' child classes, so the parent reports every number its subtree uses.
Imports GALRIRIX.ReportLib
Imports GALRIRIX.ReportLib.OfficeAddin

<Action("Процедура", "Процедура")> _
Public Class EProcedure : Inherits GARTAROElement

<GARTAROAttribute(443L, "Наименование", "________________"), Action("Наименование")> Protected [Type] As Attribute
''' <summary>
''' Never holds a value; only its Action metadata with ActionTypes.Separator matters, and the same
''' pattern repeats for each _sep field below.
''' </summary>
<Action("Sep24", "Sep24", ActionTypes.Separator)> Private _sep24 As Object = Nothing

Protected _cort As EProcedureCourt = Nothing
<GARTAROAttribute(289L, "Дата_следующего_заседания", "«__» _____ 20__ г."), Action("Дата следующего заседания в АС")> protected next_session_date As Attribute
<Action("Sep", "Sep", ActionTypes.Separator)> Private _sep As Object = Nothing

''' <summary>
''' The manager title is offered in four grammatical cases, each filled from its own identity: 317
''' nominative, 319 genitive, 579 dative and 327 instrumental.
''' </summary>
<GARTAROAttribute(317L, "Должность_АУ", "____________"), Action("Должность управляющего")> protected managerTitle As Attribute
<GARTAROAttribute(319L, "Должность_АУ.Род", "____________"), Action("Должность управляющего (род. пад.)")> protected managerTitleRP As Attribute
<GARTAROAttribute(579L, "Должность_АУ.Дат", "____________"), Action("Должность управляющего (дат. пад.)")> protected managerTitleDP As Attribute
<GARTAROAttribute(327L, "Должность_АУ.Твор", "____________"), Action("Должность управляющего (твор. пад.)")> protected managerTitleTP As Attribute
<Action("Sep1", "Sep1", ActionTypes.Separator)> Private _sep1 As Object = Nothing

<GARTAROAttribute(1L, "Номер_дела", "________________"), Action("Номер дела")> protected caseVerdict As Attribute
''' <summary>
''' Uses identity 73, which differs from BeginDate below. Each name is filled from its own
''' parameter.
''' </summary>
<GARTAROAttribute(73L, "Дата_решения", "«__» _____ 20__ г."), Action("Дата вынесения решения/определения")> protected caseVerdictDefinitionDate As Attribute
<GARTAROAttribute(62L, "Реквизиты_решения", "________________________"), Action("Реквизиты решения/определения")> protected caseAppointFoundation As Attribute
<Action("Sep12", "Sep12", ActionTypes.Separator)> Private _sep12 As Object = Nothing

<GARTAROAttribute(17L, "Дата_введения", "«__» _____ 20__ г."), Action("Дата введения")> protected BeginDate As Attribute

<GARTAROAttribute(144L, "Дата_окончания", "«__» _____ 20__ г."), Action("Дата окончания")> protected EndDate As Attribute

<GARTAROAttribute(613L, "Дата_окончания_продления", "«__» _____ 20__ г."), Action("Дата окончания/продления")> protected EndContinueDate As Attribute
<Action("Sep2", "Sep2", ActionTypes.Separator)> Private _sep2 As Object = Nothing

''' <summary>
''' Four variants of the court decision reference, each with its own identity (33, 519, 96, 628); by
''' its action label, 519 is the extended form that includes the СНИЛС.
''' </summary>
<GARTAROAttribute(33L, "Ссылка_на_решение_подр", "________________________"), Action("Ссылка на решение суда (подробно)")> protected Foundations As Attribute
<GARTAROAttribute(519L, "Ссылка_на_решение_расш", "________________________"), Action("Ссылка на решение суда (расширенная, со СНИЛС)")> protected FoundationFull As Attribute
<GARTAROAttribute(96L, "Ссылка_на_решение_крат", "________________"), Action("Ссылка на решение суда (кратко)")> protected BeginFoundation As Attribute
<GARTAROAttribute(628L, "Ссылка_на_решение_без_рекв", "________________"), Action("Ссылка на решение суда (без реквизитов)")> protected FoundationsShort As Attribute
<Action("Sep22", "Sep22", ActionTypes.Separator)> Private _sep22 As Object = Nothing

<GARTAROAttribute(72L, "Дата_утверждения_АУ", "«__» _____ 20__ г."), Action("Дата утверждения управляющего")> protected managerAppointDate As Attribute
<GARTAROAttribute(34L, "Основание_действий_АУ", "________________________"), Action("Основание действий управляющего")> protected managerFoundation As Attribute
<GARTAROAttribute(619L, "Основание_действий_АУ_сокр", "________________________"), Action("Основание действий управляющего (сокр.)")> protected managerFoundationShort As Attribute
<Action("Sep3", "Sep3", ActionTypes.Separator)> Private _sep3 As Object = Nothing

Protected _insurance As EProcedureInsurance = Nothing

Protected _pub As EPublication = Nothing

''' <summary>
''' Unlike the other date fields, this placeholder uses the numeric day.month.year form.
''' </summary>
<GARTAROAttribute(610L, "Дата_закрытия_реестра", "__.__.____г."), Action("Дата закрытия реестра")> protected registryCloseDate As Attribute
<GARTAROAttribute(616L, "Инфо_о_реестре_РИ", "________________________"), Action("Информация о реестре кредиторов (РИ)")> protected registryInfoRI As Attribute
<Action("Sep23", "Sep23", ActionTypes.Separator)> Private _sep23 As Object = Nothing
<GARTAROAttribute(442L, "Заявитель", "«__» _____ 20__ г."), Action("Заявитель")> protected managerDeclarant As Attribute
<GARTAROAttribute(625L, "Три_года_до_принятия_заявления", "«__» _____ 20__ г."), Action("Три года до даты принятия заявления")> protected declarationDate As Attribute
<Action("Sep34", "Sep34", ActionTypes.Separator)> Private _sep34 As Object = Nothing
<GARTAROAttribute(632L, "Сообщение_в_Коммерсант_о_торгах", "«__» _____ 20__ г."), Action("Сообщение в Коммерсантъ о торгах")> protected messageTrade As Attribute

''' <summary>
''' Lists exactly the 24 identities declared on this class's GARTAROAttribute fields, each once, but
''' not in declaration order: 519 and 579 sit near the end. A new attribute needs its number added
''' here as well, or ParamIdentities will leave it out.
''' </summary>
Protected Shared _ParamIdentities As Long() = New Long() _
            { _
            443L, _
            289L, _
            317L, _
            319L, _
            327L, _
            1L, _
            73L, _
            62L, _
            17L, _
            144L, _
            613L, _
            33L, _
            96L, _
            628L, _
            72L, _
            34L, _
            619L, _
            610L, _
            616L, _
            442L, _
            519L, _
            579L, _
            625L, _
            632L _
            }
''' <summary>
''' Builds a new array on each read: the own 24 identities, then the court's 6, the publication's 10
''' and the insurance's 2, for 42 numbers in that order.
''' </summary>
Public Overrides ReadOnly Property ParamIdentities() As Long()
    Get
        ' ArrayList boxes each Long, so the typed ToArray below is needed to get back a Long
        ' array; every source added here is a Long array, so that conversion does not fail.
        Dim temp As New ArrayList
        temp.AddRange(_ParamIdentities)
        temp.AddRange(EProcedureCourt._ParamIdentities)
        temp.AddRange(EPublication._ParamIdentities)
        temp.AddRange(EProcedureInsurance._ParamIdentities)
        Dim result() As Long = temp.ToArray(GetType(Long))
        Return result
    End Get
End Property

''' <summary>
''' Appends the children in the same order in which ParamIdentities concatenates their identity
''' arrays.
''' </summary>
Public Sub New()
    MyBase.New("Процедура", ElementKind.Parent, "Процедура")
    AppendChild(New EProcedureCourt())
    AppendChild(New EPublication())
    AppendChild(New EProcedureInsurance())

End Sub


End Class
