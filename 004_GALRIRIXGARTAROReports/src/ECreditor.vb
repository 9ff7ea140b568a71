' Declares a single-valued creditor element with the same three fields as EContact, though it
' inherits GARTAROElement directly; the constructor replaces the placeholder id 0 in each Tag.
Imports GALRIRIX.ReportLib

<OfficeAddin.Action("Кредитор", "Кредитор")> _
Public Class ECreditor
    Inherits GARTAROElement
    <GARTAROAttribute(0, "Имя", "________________")> <OfficeAddin.Action("Имя")> _
    Protected shortName As Attribute
    <GARTAROAttribute(0, "Имя.Род", "________________")> <OfficeAddin.Action("Имя (род. падеж)")> _
    Protected shortNameRP As Attribute
    <GARTAROAttribute(0, "Адрес", "________________")> <OfficeAddin.Action("Адрес")> _
    Protected address As Attribute


    ''' <summary>
    ''' Must stay in step with the Tags set in the constructor: 156 for name, 627 for genitive name
    ''' and 157 for address.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = New Long() {156, 627, 157}
    Public Overrides ReadOnly Property ParamIdentities() As Long()
        Get
            Return _ParamIdentities
        End Get
    End Property
    Public Sub New()
        MyBase.New("Кредитор", ElementKind.Variable, "Кредитор")
        shortName.Tag = 156
        shortNameRP.Tag = 627
        address.Tag = 157
    End Sub
End Class
