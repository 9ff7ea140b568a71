' Defines the agenda-question element: five attributes bound to parameter ids 508, 498, 499, 500
' and 510, plus a check for whether a field list names the agenda-variants XSLT template.
' EAssembly appends an instance as a child and folds this id list into its own ParamIdentities.
Imports GALRIRIX.ReportLib
Imports GALRIRIX.GARTARO.Common

''' <summary>
''' Вопросы повестки дня
''' </summary>
<OfficeAddin.Action("Вопрос повестки дня", "Вопрос")> _
Public Class EAgenda
    Inherits GARTAROElement
    '508 Назание, 
    <OfficeAddin.Action("Название")> <GARTAROAttribute(508, "Название", "________________________")> _
    Protected AgendaName As Attribute


    '498 Тип бюлетения
    <OfficeAddin.Action("Тип бюллетеня")> <GARTAROAttribute(498, "Тип_бюллетеня", "________________")> _
    Protected AgendaType As Attribute
    '499 номер вопроса, 
    <OfficeAddin.Action("Номер вопроса для голосования")> <GARTAROAttribute(499, "Номер_вопроса", "________________")> _
    Protected AgendaNumber As Attribute
    '500 Формулировка решения
    <OfficeAddin.Action("Формулировка решения по вопросу")> <GARTAROAttribute(500, "Формулировка_решения", "________________________")> _
    Protected AgendaResult As Attribute
    '510 Таблица с вариантами решения
    <OfficeAddin.Action("Таблица с вариантами решения", "AddBookMarkAgendaVariants")> <GARTAROAttribute(510, "Варианты_решения", "________________________")> _
    Protected AgendaTableVariants As Attribute
    ''' <summary>
    ''' Protected Friend so that EAssembly can read it; EAgenda itself keeps the base
    ''' ParamIdentities.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = New Long() {508, 498, 499, 500, 510}

    ''' <summary>
    ''' Compares each entry exactly and case-sensitively with the fixed template path. An empty list
    ''' gives False, and an entry that is not a String throws InvalidCastException.
    ''' </summary>
    Public Shared Function AddIdElementAgenda(ByVal field As ArrayList) As Boolean
        Dim nameOfTemplateForAgenda As String = "шаблон:\forms\agenda_variants.xslt"
        For Each a As String In field
            If a.Equals(nameOfTemplateForAgenda) Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Sub New()
        MyBase.New("Вопрос", ElementKind.Enumerable, "Вопрос повестки дня")
    End Sub
End Class
