' Declares the meeting-participant element: name, representative details, and vote count and
' share, bound to ids 509 and 501–507 by their GARTAROAttributes. EAssembly appends it as a child.
' Because this class keeps the base ParamIdentities, its ids reach the generator through
' EAssembly.ParamIdentities.
Imports GALRIRIX.ReportLib
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Common

<OfficeAddin.Action("Участник", "Участник")> _
 Public Class ERepresentative
    Inherits GARTAROElement


    <GARTAROAttribute(509, "ФИО", "________________")> <OfficeAddin.Action("Наименование/ФИО")> _
    Protected UchsobrName As Attribute
    ''' <summary>
    ''' Holds no data; it only carries the separator action between the participant's own name and
    ''' the representative fields.
    ''' </summary>
    <OfficeAddin.Action("Sep32", "Sep32", OfficeAddin.ActionTypes.Separator)> _
    Private sep32 As Object = Nothing

    <OfficeAddin.Action("ФИО Представителя")> <GARTAROAttribute(501, "Представитель.ФИО", "________________")> _
    Protected ReprName As Attribute
    <OfficeAddin.Action("Адрес представителя")> <GARTAROAttribute(502, "Представитель.Адрес", "________________________")> _
    Protected ReprAddress As Attribute
    <OfficeAddin.Action("Статус представителя")> <GARTAROAttribute(503, "Представитель.Статус", "________________")> _
    Protected ReprStatus As Attribute
    <OfficeAddin.Action("Паспортные данные представителя")> <GARTAROAttribute(504, "Представитель.Паспорт", "________________")> _
    Protected ReprPassport As Attribute
    <OfficeAddin.Action("Документ предоставляющий полномочия представителя")> <GARTAROAttribute(505, "Представитель.Документ", "________________")> _
    Protected ReprDocument As Attribute

    '506 ЧисЛо голосов
    <OfficeAddin.Action("Число голосов")> <GARTAROAttribute(506, "Число_голосов", "________________")> _
    Protected UchsobdSum As Attribute
    '507 Процент голосов
    <OfficeAddin.Action("Процент голосов")> <GARTAROAttribute(507, "Процент_голосов", "________________")> _
    Protected UchsobdPercent As Attribute

    ''' <summary>
    ''' Protected Friend so that EAssembly can read it; the order matches the declared fields.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = New Long() {509, 501, 502, 503, 504, 505, 506, 507}
    Public Sub New()
        MyBase.New("Участник", ElementKind.Enumerable, "Участник")
    End Sub
End Class
