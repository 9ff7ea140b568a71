' Declares a single-valued debtor element whose name, address and debt attributes are declared
' with id 0; the constructor assigns their real parameter ids, which ParamIdentities also reports.
Imports GALRIRIX.ReportLib
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Common

<OfficeAddin.Action("Дебитор", "Дебитор")> _
Public Class EDebitor
    Inherits GARTAROElement
    <GARTAROAttribute(0, "Имя", "________________")> <OfficeAddin.Action("Имя")> _
    Protected shortName As Attribute
    <GARTAROAttribute(0, "Адрес", "________________")> <OfficeAddin.Action("Адрес")> _
    Protected address As Attribute

    <GARTAROAttribute(0, "Задолженность", "")> <OfficeAddin.Action("Задолженность")> _
    Protected sum As Attribute
    ''' <summary>
    ''' These are the ids the constructor writes into the Tags: 87 for name, 85 for address and 86
    ''' for debt.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = New Long() {87, 85, 86}
    Public Overrides ReadOnly Property ParamIdentities() As Long()
        Get
            Return _ParamIdentities
        End Get
    End Property
    Public Sub New()
        MyBase.New("Дебитор", ElementKind.Variable, "Дебитор")
        shortName.Tag = 87
        address.Tag = 85
        sum.Tag = 86
    End Sub
End Class
