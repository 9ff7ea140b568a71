' Abstract contact element that declares name, genitive name and address with id 0; subclasses
' such as ETax must set each Tag to a real parameter id in their constructor.
Imports GALRIRIX.ReportLib

Public MustInherit Class EContact
    Inherits GARTAROElement
    <OfficeAddin.Action("Имя")> <GARTAROAttribute(0, "Имя", "________________")> _
    Protected shortName As Attribute
    <GARTAROAttribute(0, "Имя.Род", "________________")> <OfficeAddin.Action("Имя (род. падеж)")> _
    Protected shortNameRP As Attribute

    <GARTAROAttribute(0, "Адрес", "________________")> <OfficeAddin.Action("Адрес")> _
    Protected address As Attribute



    Public Sub New(ByVal name As String, ByVal kind As ElementKind, ByVal desc As String)
        MyBase.New(name, kind, desc)
    End Sub

End Class
