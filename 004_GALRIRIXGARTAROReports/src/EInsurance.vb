' Abstract insurance element whose insurer and requisites attributes use plain ElementAttribute,
' so no parameter id comes from their declaration; _Eval only delegates to the base lookup.
Imports GALRIRIX.ReportLib

Public MustInherit Class EInsurance
    Inherits GARTAROElement
    <ElementAttribute("Страховщик", "________")> <OfficeAddin.Action("Страховщик")> _
    Protected insurer As Attribute
    <ElementAttribute("Реквизиты", "________")> <OfficeAddin.Action("Реквизиты")> _
    Protected requisities As Attribute
    Public Sub New(ByVal name As String, ByVal kind As ElementKind, ByVal desc As String)
        MyBase.New(name, kind, desc)
    End Sub
    Protected Overrides Sub _Eval(ByVal context As Object)
        MyBase._Eval(context)

    End Sub

End Class
