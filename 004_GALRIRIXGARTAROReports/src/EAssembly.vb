' Builds the meeting element from attributes for the meeting, the review of materials,
' registration, the agenda list and a last-meeting date, each bound by its GARTAROAttribute id.
' The constructor appends an EAgenda and an ERepresentative as children. ParamIdentities joins
' this class's ids with theirs, so one list covers the whole subtree. The Sep fields carry only
' separator actions and hold no data.
Imports GALRIRIX.ReportLib
Imports GALRIRIX.GARTARO.Common

''' <summary>
''' Собрание
''' </summary>
<OfficeAddin.Action("Собрание", "Собрание")> _
Public Class EAssembly
    Inherits GARTAROElement

    ''' <summary>
    ''' Here the parameter id is the first GARTAROAttribute argument, and the constructor sets no
    ''' Tags.
    ''' </summary>
    <OfficeAddin.Action("Дата собрания")> <GARTAROAttribute(481, "Дата", "«__» _____ 20__ г.")> _
    Protected AssemblyDate As Attribute
    <OfficeAddin.Action("Адрес собрания")> <GARTAROAttribute(459, "Адрес", "________________________")> _
    Protected AssemblyAddress As Attribute
    <OfficeAddin.Action("Время начала собрания")> <GARTAROAttribute(385, "Время_начала", "«__» _____ 20__ г.")> _
    Protected AssemblyTime As Attribute
    <OfficeAddin.Action("Sep30", "Sep30", OfficeAddin.ActionTypes.Separator)> _
    Private sep30 As Object = Nothing

    <OfficeAddin.Action("Дата ознакомления с материалами")> <GARTAROAttribute(514, "Ознакомление.Дата", "«__» _____ 20__ г.")> _
    Protected AssemblyDate2 As Attribute
    <OfficeAddin.Action("Время начала ознакомления с материалами")> <GARTAROAttribute(399, "Ознакомление.Время_начала", "«__» _____ 20__ г.")> _
    Protected AssemblyTimeBegin As Attribute
    <OfficeAddin.Action("Время окончания ознакомления с материалами")> <GARTAROAttribute(400, "Ознакомление.Время_окончания", "«__» _____ 20__ г.")> _
    Protected AssemblyTimeEnd As Attribute
    <OfficeAddin.Action("Адрес ознакомления с материалам")> <GARTAROAttribute(421, "Ознакомление.Адрес", "________________")> _
    Protected AssemblyTimeInfo As Attribute
    <OfficeAddin.Action("Sep31", "Sep31", OfficeAddin.ActionTypes.Separator)> _
    Private sep31 As Object = Nothing

    <OfficeAddin.Action("Дата регистрации")> <GARTAROAttribute(515, "Регистрация.Дата", "________________")> _
    Protected AssemblyRegDate As Attribute
    <OfficeAddin.Action("Время начала регистрации")> <GARTAROAttribute(387, "Регистрация.Время_начала", "________________")> _
    Protected AssemblyRegBegin As Attribute
    <OfficeAddin.Action("Время окончания регистрации")> <GARTAROAttribute(386, "Регистрация.Время_окончания", "________________")> _
    Protected AssemblyRegEnd As Attribute
    <OfficeAddin.Action("Sep32", "Sep32", OfficeAddin.ActionTypes.Separator)> _
    Private sep32 As Object = Nothing

    <OfficeAddin.Action("Повестка дня")> <GARTAROAttribute(570, "Повестка", "________________________")> _
    Protected AgendaList As Attribute

    Protected _cort As EAgenda = Nothing
    Protected _cort2 As ERepresentative = Nothing
    <OfficeAddin.Action("Sep33", "Sep33", OfficeAddin.ActionTypes.Separator)> _
    Private sep33 As Object = Nothing

    <OfficeAddin.Action("Дата собрания с вопросом о продлении РИ")> <GARTAROAttribute(617, "Дата_собрания_продление_РИ", "________________________")> _
    Protected LastAssemblyDateForContinieRI As Attribute

    ''' <summary>
    ''' These are the eleven ids of this element's own attributes; 570 is not among them, so
    ''' ParamIdentities does not report it.
    ''' </summary>
    Protected Shared _ParamIdentities As Long() = New Long() {481, 459, 385, 399, 400, 421, 387, 386, 514 _
                                                           , 515, 617}

    Public Overrides ReadOnly Property ParamIdentities() As Long()
        Get
            ' Ids are added in this order: this class's own, then EAgenda's, then
            ' ERepresentative's, giving 11 + 5 + 8 = 24 ids with no overlap today; duplicates
            ' would not be removed.
            Dim ids As New ArrayList
            ids.AddRange(_ParamIdentities)
            ids.AddRange(EAgenda._ParamIdentities)
            ids.AddRange(ERepresentative._ParamIdentities)
            ' ToArray(GetType(Long)) needs every element to be a boxed Long, which holds because
            ' all three sources are Long arrays.
            Return DirectCast(ids.ToArray(GetType(Long)), Long())
        End Get
    End Property
    Public Sub New()
        MyBase.New("Собрание", ElementKind.Enumerable, "Собрание")
        ' Each EAssembly gets its own child instances. ParamIdentities reads the children's shared
        ' id arrays rather than these objects.
        AppendChild(New EAgenda())
        AppendChild(New ERepresentative())
    End Sub
End Class
