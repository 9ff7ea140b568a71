' Arbitration court child of the procedure: six attributes hold the court's name in four
' grammatical cases, its address, and its region in the genitive. The shared array gives
' EProcedure those six identities.
Imports GALRIRIX.ReportLib
Imports GALRIRIX.ReportLib.OfficeAddin


<Action("Арбитражный суд", "АС")> _
Public Class EProcedureCourt : Inherits GARTAROElement

    <GARTAROAttribute(22L, "Наименование", "________________"), Action("Наименование")> protected procedurecourtName As Attribute
    <GARTAROAttribute(292L, "Наименование.Род", "________________"), Action("Наименование (род. пад.)")> protected procedurecourtNameRP As Attribute
    <GARTAROAttribute(325L, "Наименование.Твор", "________________"), Action("Наименование (твор. пад.)")> protected procedurecourtNameTP As Attribute
    <GARTAROAttribute(618L, "Наименование.Предл", "________________"), Action("Наименование (предл. пад.)")> protected procedurecourtNamePP As Attribute
    <Action("Sep", "Sep", ActionTypes.Separator)> Private _sep As Object = Nothing
    <GARTAROAttribute(2L, "Адрес", "________________"), Action("Адрес")> protected procedurecourtAddress As Attribute
    <GARTAROAttribute(441L, "Регион.Род", "________________"), Action("Регион (род. пад.)")> protected procedurecourtRegion As Attribute

    ''' <summary>
    ''' Holds the same six numbers as the attributes above, with the address identity 2 first rather
    ''' than in declaration order.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = New Long() _
                {
                2L, _
                22L, _
                292L, _
                325L, _
                618L, _
                441L _
                }


    ''' <summary>
    ''' Sets no Tag values, unlike the insurance and account elements; its numbers appear only in
    ''' the GARTAROAttribute declarations.
    ''' </summary>
    Public Sub New()
        MyBase.New("АС", ElementKind.Parent, "Арбитражный суд")
    End Sub

End Class
